Imports System.Runtime.InteropServices
Imports System.Threading

Imports RenraRia.Localization

Namespace RenraRia.Hardware
Public Class DriveController
    Implements ILocalizationResource

    ''' <summary>
    ''' Value returned by CreateFile when the device or file could not be opened.
    ''' </summary>
    Private Shared ReadOnly INVALID_HANDLE_VALUE As IntPtr = New IntPtr(-1I)
    ''' <summary>
    ''' Lock drive time out in milliseconds. The lock attempt is tried for (LockTimeOut / LockRetries)
    ''' milliseconds before it times out.
    ''' </summary>
    Private Shared ReadOnly LockTimeOut As Integer = 5000
    ''' <summary>
    ''' Number of times to try and lock the drive.
    ''' </summary>
    Private Shared ReadOnly LockRetries As Integer = 10
    ''' <summary>
    ''' Local resource INI section class name.
    ''' </summary>
    Private Shared ReadOnly _ResourceClassName As String
    ''' <summary>
    ''' Local array of resources.
    ''' </summary>
    Private Shared _Resources As String()
    ''' <summary>
    '''  Get the local culture resources.
    ''' </summary>
    ''' <value>The local culture resources.</value>
    Private Shared WithEvents _LocalizationBase As LanguageResourceBase
    ''' <summary>
    ''' Local culture name.
    ''' </summary>
    Private Shared _CurrentCultureName As String

    ''' <summary>
    ''' DeviceIoControl is used to send or receive control requests between an application and a device driver.
    ''' These control requests are I/O requests sent as IRPs. For more information,
    ''' see IRP_MJ_DEVICE_CONTROL, IRP_MJ_INTERNAL_DEVICE_CONTROL, and I/O Control Codes in the Windows DDK documentation.
    ''' </summary>
    ''' <param name="deviceHandle">A handle to the device to perform the operation.</param>
    ''' <param name="ioControlCode">The control code for the operation. This value identifies the specific operation to be performed and the type of device on which to perform it.</param>
    ''' <param name="InBuffer">A pointer to the input buffer that contains the data required to perform the operation. The format of this data depends on the value of the dwIoControlCode parameter.</param>
    ''' <param name="nInBufferSize">The size of the input buffer, in bytes.</param>
    ''' <param name="OutBuffer">A pointer to the output buffer that is to receive the data returned by the operation. The format of this data depends on the value of the dwIoControlCode parameter.</param>
    ''' <param name="nOutBufferSize">The size of the output buffer, in bytes.</param>
    ''' <param name="pBytesReturned">A pointer to a variable that receives the size, in bytes, of the data stored into the output buffer.</param>
    ''' <param name="pOverlapped">A pointer to an OVERLAPPED structure.</param>
    ''' <returns>True if successful, false otherwise.</returns>
    <Runtime.InteropServices.DllImport("kernel32", CharSet:=Runtime.InteropServices.CharSet.Auto, ExactSpelling:=False, SetLastError:=True)>
    Private Shared Function DeviceIoControl(<Runtime.InteropServices.[In]> ByVal deviceHandle As IntPtr, <Runtime.InteropServices.[In]> ByVal ioControlCode As ControlCode, <Runtime.InteropServices.[In]> <Runtime.InteropServices.Optional()> ByVal InBuffer As IntPtr, <Runtime.InteropServices.[In]> ByVal nInBufferSize As Integer, <Runtime.InteropServices.Out()> <Runtime.InteropServices.Optional()> ByVal OutBuffer As IntPtr, <Runtime.InteropServices.[In]> ByVal nOutBufferSize As Integer, <Runtime.InteropServices.Optional()> <Runtime.InteropServices.Out()> ByRef pBytesReturned As Integer, <Runtime.InteropServices.[In]> <Runtime.InteropServices.Out()> <Runtime.InteropServices.Optional()> ByVal pOverlapped As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' The CreateFile function creates or opens a file, stream, or directory.
    ''' </summary>
    ''' <param name="lpFileName">The name of an object to be created or opened. All paths must not exceed MAX_PATH (260) characters. To extend this limit, prefix the path with \?\ to specify using Unicode strings with up to 32,767 characters.</param>
    ''' <param name="dwDesiredAccess">The requested access to the object, which can be summarized as read, write, both or neither.</param>
    ''' <param name="dwShareMode">The requested sharing mode of the object. An object can be requested for exclusive access or for shared read, shared write, shared read/write, or deny delete access.</param>
    ''' <param name="lpSecurityAttributes">A pointer to a SECURITY_ATTRIBUTES structure that contains two separate but related data members: an optional security descriptor, and a Boolean value that determines whether the returned handle can be inherited by child processes.</param>
    ''' <param name="dwCreationDisposition">An action to take on a file or device that exists or does not exist. For devices other than files, this parameter is usually set to OPEN_EXISTING.</param>
    ''' <param name="dwFlagsAndAttributes">The file attributes and flags, such as FILE_ATTRIBUTE_NORMAL.</param>
    ''' <param name="hTemplateFile">A valid handle to a template file with the GENERIC_READ access right. The template file supplies extended attributes for the file that is being created. This parameter can be NULL.</param>
    ''' <returns>If the function succeeds, the return value is an open handle to a specified file. If the function fails, the return value is INVALID_HANDLE_VALUE.</returns>
    <Runtime.InteropServices.DllImport("kernel32.dll", CharSet:=Runtime.InteropServices.CharSet.Unicode, SetLastError:=True)>
    Public Shared Function CreateFile(lpFileName As String, dwDesiredAccess As DriveController.AccessFlags, dwShareMode As DriveController.ShareFlags, lpSecurityAttributes As IntPtr, dwCreationDisposition As DriveController.CreationDisposition, dwFlagsAndAttributes As DriveController.FileFlagsAndAttributes, hTemplateFile As IntPtr) As IntPtr
    End Function

    ''' <summary>
    ''' Prevents or allows the removal of media from a storage device. This function is typically used with tape and optical disk devices.
    ''' It is recommended that file systems and mounted file systems use FSCTL_LOCK_VOLUME or IOCTL_STORAGE_EJECTION_CONTROL instead of this call.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=2, Size:=1)>
    Private Structure PREVENT_MEDIA_REMOVAL
        Public PreventMediaRemoval As Boolean
    End Structure

    ''' <summary>
    ''' CloseHandle closes an open object handle.
    ''' </summary>
    ''' <param name="hObject">A valid handle to an open object.</param>
    ''' <returns>If the function succeeds, the return value is nonzero. If the function fails, the return value is zero.</returns>
    <Runtime.InteropServices.DllImport("kernel32", SetLastError:=True)>
    Public Shared Function CloseHandle(ByVal hObject As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Libraries must create a set of default localization resources as well as a list of the cultures
    ''' for which the library provides local resource data. The list is provided indirectly via a function
    ''' call that generates the array of local culture names. The use of  a function facilitates solution
    ''' loading of the default resource if the default language is localized. The local resources and
    ''' culture names are Friend (Assembly) values simply because they are not expected to be used
    ''' outside the library.
    ''' </summary>
    ''' <param name="CultureName">Culture to return resource strings.</param>
    ''' <param name="CurrentCultureName">Culture name of returned strings.</param>
    ''' <returns>Array of resource strings.</returns>
    Public Shared Function GetLocalResources(ByVal CultureName As String, ByRef CurrentCultureName As String) As String()
        If Strings.Left(CultureName, 2) = "" Then
            CurrentCultureName = ""
            Return New String(9) {"",
                                  "",
                                  "",
                                  "",
                                  "",
                                  "",
                                  "",
                                  "",
                                  "",
                                  ""}
        Else
            CurrentCultureName = ""
            Return New String() {"",
                                 "",
                                 "",
                                 "",
                                 "",
                                 "",
                                 "",
                                 "",
                                 "",
                                 ""}
        End If
    End Function

    ''' <summary>
    ''' Provides the resource strings and the initial culture name used for those values.
    ''' </summary>
    ''' <returns>Default resource strings.</returns>
    Private Shared Function GetDefaultLocalResources() As String()
        ' Initialize any local resources that must be loaded from a resource DLL file. It is assumed that
        ' their storage will be created here and the class INI resource section will also be created here.
        _LocalizationBase = LocalizationBase.LanguageResource

        ' NOTE: This code must be inserted in the GetDefaultLocalResources procedure if the strings are
        ' built into the library.
        ' Check to see if the default language resources are being loaded for localization. Since the INI
        ' resource section for the current culture does not exist, the default loading must always be done.
        ' In the resource section is not filled in, the procedure will use the default library resource
        ' strings as opposed to user provided localization data.
        Dim CurrentCultureName As String = My.Application.Culture.Name
        Dim ResourceSection As INI.Section = Nothing
        If _LocalizationBase IsNot Nothing Then
            ResourceSection = _LocalizationBase.LoadResourceDataSection(CurrentCultureName, _ResourceClassName)
            ' Indicate that the resources are loaded for the current UI culture.
            If ResourceSection IsNot Nothing Then _CurrentCultureName = CurrentCultureName
        End If
        If ResourceSection IsNot Nothing Then
            ' Load the local resources from the ResourceSection INI section.
            Return LanguageResourceBase.LoadLocalizationFromSection(ResourceSection, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(CurrentCultureName, Nothing))
        Else
            ' Load the local resources from hard coded strings. No user overrides have been created.
            Return GetLocalResources(CurrentCultureName, _CurrentCultureName)
        End If
    End Function

    ''' <summary>
    ''' All classes that implement ILocalizationResource can provide a list of resource names which
    ''' are used to provide either indices or keys into the resource array. This function simply returns
    ''' an array of the Enum names that are used in most implementations of
    ''' ILocalizationResource.GetCultureData.
    ''' </summary>
    ''' <returns>Array of resource names.</returns>
    Public Shared Function ResourceNames() As String()
        Return [Enum].GetNames(GetType(ResourceIndex))
    End Function

    ''' <summary>
    ''' Gets the class's resource class name.
    ''' </summary>
    ''' <returns>The resource section (class) name.</returns>
    Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    ''' <summary>
    ''' The function returns an array of culture names for which localized resource are provided through
    ''' the ILocalizationResource interface. The array can be empty if no localization is supported.
    ''' </summary>
    ''' <returns>An array of local culture names.</returns>
    Private Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
        Return New String(1) {"", ""}
    End Function

    ''' <summary>
    ''' This is used to get the last cultural data that was either set by this class or loaded from 
    ''' the language resource class. It can be used by libraries that do not wish to expose the _Resources
    ''' array directly. 
    ''' </summary>
    ''' <returns>Current culture's name.</returns>
    Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
        If _CurrentCultureName IsNot Nothing Then Return _CurrentCultureName
        If My.Application.Culture.Name.StartsWith("") Then Return "" Else Return ""
    End Function

    ''' <summary>
    ''' Get a set of local resource strings for the specified culture. The function is expected to return
    ''' Nothing if a culture is not supported.
    ''' </summary>
    ''' <param name="CultureName">Culture name.</param>
    ''' <param name="Names">Array of resource names.</param>
    ''' <param name="Values">Array of resource strings.</param>
    ''' <returns>True if the culture is supported and Names and Values set.</returns>
    Private Function GetCultureData(ByVal CultureName As String, ByRef Names As String(), ByRef Values As String()) As Boolean Implements ILocalizationResource.GetCultureData
        ' Return the resource names via the ResourceIndex Enum names.
        Names = [Enum].GetNames(GetType(ResourceIndex))

        If _Resources Is Nothing Then
            Values = GetLocalResources(GetCurrentCultureName(), Nothing)
        Else
            Values = CType(_Resources.Clone, String())
        End If
        Return True
    End Function

    ''' <summary>
    ''' Set a different set of resource strings. In many cases, only the locale's resources are known and 
    ''' cannot be either loaded implicitly or set using the class's property procedures. This function
    ''' provides those values to the class allowing for locale specific values to be used when needed.
    ''' The purpose of this function is to allow a translator to be used to set the localized resource
    ''' strings.
    ''' </summary>
    ''' <param name="CultureName">Name of the culture for the resource set.</param>
    ''' <param name="Names">Array of resource names.</param>
    ''' <param name="Values">Array of resource strings.</param>
    ''' <returns>True if the culture is supported and both arrays are valid.</returns>
    Private Function SetCultureData(ByVal CultureName As String, ByVal Names As String(), ByVal Values As String()) As Boolean Implements ILocalizationResource.SetCultureData
        Dim Labels As String() = [Enum].GetNames(GetType(ResourceIndex))
        Dim Resources As String() = GetLocalResources(CultureName, Nothing)
        For i As Integer = 0 To Names.GetUpperBound(0)
            Dim Index As ResourceIndex
            If [Enum].TryParse(Names(i), Index) Then Resources(Index) = Values(i)
        Next
        ' Set the culture name and the local resources now. Clean out any user provided resources.
        _CurrentCultureName = CultureName
        _Resources = Resources

        Return True
    End Function

    ''' <summary>
    ''' A program can update the resource strings loaded from a localization file or DLL after the
    ''' culture is set by changing the current UI culture. In addition, the program UI can call back into
    ''' the library to set the resources using this method. 
    ''' </summary>
    ''' <param name="CultureName">Current UI culture name.</param>
    Private Sub SetCurrentCultureName(ByVal CultureName As String) Implements ILocalizationResource.SetCurrentCultureName
        ' Handle updating the local resources for the current thread's UI culture if the resource
        ' file or DLL was loaded after the override was called or is in the process of loading.
        If _LocalizationBase IsNot Nothing Then
            Dim ResourceSection As INI.Section = _LocalizationBase.LoadResourceDataSection(CultureName, GetResourceClassName())
            If ResourceSection IsNot Nothing Then
                ' The new culture's resource strings are now available. Load them in.
                _Resources = LanguageResourceBase.LoadLocalizationFromSection(ResourceSection, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(GetCurrentCultureName(), Nothing))
                If _Resources IsNot Nothing Then
                    ' Indicate that the resources are loaded for the current UI culture.
                    _CurrentCultureName = CultureName
                Else
                    ' The resource file was unloaded. Return to the default resource.
                    _Resources = GetLocalResources(CultureName, _CurrentCultureName)
                End If
            Else
                ' The resource file was unloaded. Return to the default resource.
                _Resources = GetLocalResources(CultureName, _CurrentCultureName)
            End If
        Else
            ' The resource file was unloaded. Return to the default resource.
            _Resources = GetLocalResources(CultureName, _CurrentCultureName)
        End If
    End Sub

    ''' <summary>
    ''' Opens the specified drive for device access. The drive must be
    ''' removable or a CD-ROM drive or an exception will be thrown. An
    ''' exception is also thrown if the drive cannot be opened.
    ''' </summary>
    ''' <param name="Drive">System.IO.DriveInfo Drive to be opened</param>
    ''' <returns>System.IntPtr Access token value. CloseHandle must be called on the pointer value.</returns>
    Private Shared Function OpenVolume(ByVal Drive As IO.DriveInfo) As IntPtr
        ' Build the filename used to gain device access.
        Dim fileName As String = Drive.Name(0)
        Dim access As AccessFlags

        ' Select the appropriate mode in which to access the device.
        Select Case Drive.DriveType
            Case IO.DriveType.Removable
                access = AccessFlags.Read
            Case IO.DriveType.CDRom
                access = AccessFlags.Read
            Case IO.DriveType.Fixed
                Throw New ArgumentException(String.Format(_Resources(ResourceIndex.ExceptionNoRemovable), Drive.Name))
            Case IO.DriveType.Network
                Throw New ArgumentException(String.Format(_Resources(ResourceIndex.ExceptionNoRemovable), Drive.Name))
            Case Else
                Throw New ArgumentException(String.Format(_Resources(ResourceIndex.ExceptionNoRemovable), Drive.Name))
        End Select

        Dim accessToken As IntPtr = CreateFile(String.Format("\\.\{0}:", fileName), access, ShareFlags.Read Or ShareFlags.Write, IntPtr.Zero, CreationDisposition.OpenExisting, FileFlagsAndAttributes.NoFlags, IntPtr.Zero)

        If accessToken = INVALID_HANDLE_VALUE Then
            Throw New IO.IOException(String.Format(_Resources(ResourceIndex.ExceptionNotOpened), Err.LastDllError))
        End If

        Return accessToken
    End Function

    ''' <summary>
    ''' Requests WinXP to lock the volume if there are no other processes
    ''' that have a handle opened to files on the volume (such as an open file,
    ''' a mounted folder, or a directory handle). When an application locks a
    ''' volume, it gains exclusive access to the volume. Locking a volume
    ''' flushes the cache for that volume. The data structures used by the file
    ''' system remain in a state that minimizes the corruption of the volume if
    ''' an error occurs. This prevents other processes from accessing the volume
    ''' until the volume is dismounted or unlocked. This is managed transparently
    ''' by the file system, therefore, if an IO operation on the volume is issued
    ''' after the lock, the system will try to unlock the volume in order to service
    ''' the request. On WinXP only one lock can exist per volume, hence there is no
    ''' need for a lock count.
    ''' 
    ''' IMPORTANT NOTE: If another process already has a file opened on the drive
    ''' the IO request will fail silently and no exception will be thrown! Always
    ''' used in conjunction with DismountVolume.
    ''' </summary>
    ''' <param name="accessToken">Drive to be locked.</param>
    ''' <returns>System.Boolean True on success, false on failure</returns>
    Private Shared Function LockVolume(ByVal accessToken As IntPtr, ByVal Drive As String) As Boolean
        Dim retVal As Boolean
        Dim pBytesReturned As Integer
        Dim currentTry As Integer = 1
        Dim sleepAmount As Integer = LockTimeOut \ LockRetries

        For currentTry = 1 To LockRetries
            retVal = DeviceIoControl(accessToken, ControlCode.LockVolume, IntPtr.Zero, 0, IntPtr.Zero, 0, pBytesReturned, IntPtr.Zero)
            If retVal Then
                Return True
            End If

            Dim lastError As Integer = Err.LastDllError
            If lastError = 5 Then
                ' Access denied.
                Err.Clear()
                ' This can be misleading if the volume has already been locked...
                Return True
            End If
            Thread.Sleep(sleepAmount)
        Next

        'Failed to lock drive after specified amount of time.
        Return False
    End Function

    ''' <summary>
    ''' Invalidates the volume and disamounts it, allowing for a disk to change.
    ''' A locked volume must be dismounted. This function invalidates the handles
    ''' to the open files on this volume so that the volume can be dismounted. Then
    ''' the dismount operation dismounts the underlying storage device. The file
    ''' system that this volume is mounted with does necessary cleanup before the
    ''' dismount and then dismounts the storage.
    ''' 
    ''' IMPORTANT NOTE: Use in conjunction with LockVolume.
    ''' </summary>
    ''' <param name="accessToken">Drive to be dismounted.</param>
    ''' <returns>System.Boolean True on success, false on failure.</returns>
    Private Shared Function DismountVolume(ByVal accessToken As IntPtr) As Boolean
        Dim retVal As Boolean
        Dim pBytesReturned As Integer
        retVal = DeviceIoControl(accessToken, ControlCode.DismountVolume, Nothing, 0, Nothing, 0, pBytesReturned, IntPtr.Zero)
        Return retVal
    End Function

    ''' <summary>
    ''' Disable or enable media removal from the drive specified by the
    ''' accessToken parameter by using the PREVENT_MEDIA_REMOVAL control
    ''' code. A media storage drive has a mechanism controlled by software
    ''' to eject the media compatible with the mechanical capability of
    ''' the device. If the PREVENT_MEDIA_REMOVAL flag has been set with
    ''' this IOCTL, the media eject mechanism of the device is disabled.
    ''' </summary>
    ''' <param name="accessToken">Handle to the drive.</param>
    ''' <param name="disableRemoval">True to prevent media removal, false to allow.</param>
    ''' <returns>System.Boolean True on success, false on failure.</returns>
    Private Shared Function PreventRemovalOfVolume(ByVal accessToken As IntPtr, ByVal disableRemoval As Boolean) As Boolean
        Dim NotUsed As IntPtr

        Dim piInBuffer As PREVENT_MEDIA_REMOVAL
        Dim szInBuffer As Integer = Marshal.SizeOf(GetType(PREVENT_MEDIA_REMOVAL))
        Dim pBytesReturned As Integer

        Dim pIoBuffer As IntPtr = IntPtr.Zero
        Dim retVal As Boolean = False

        Try
            pIoBuffer = Marshal.AllocCoTaskMem(szInBuffer)

            piInBuffer.PreventMediaRemoval = disableRemoval
            Marshal.StructureToPtr(piInBuffer, pIoBuffer, False)

            retVal = DeviceIoControl(accessToken, ControlCode.StorageMediaRemoval, pIoBuffer, szInBuffer, NotUsed, 0, pBytesReturned, IntPtr.Zero)
        Finally
            If pIoBuffer <> IntPtr.Zero Then
                Marshal.FreeCoTaskMem(pIoBuffer)
            End If
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Ejects the media. If another process is currently using the
    ''' drive the eject will FAIL SILENTLY (no exception). Consider
    ''' using the LockVolume and DismountVolume before calling this
    ''' method.
    ''' </summary>
    ''' <param name="accessToken">Drive to have the media ejected.</param>
    ''' <returns>System.Boolean True on success, false on failure.</returns>
    Private Shared Function EjectMedia(ByVal accessToken As IntPtr) As Boolean
        Dim pBytesReturned As Integer
        Dim NotUsed As IntPtr
        Return DeviceIoControl(accessToken, ControlCode.StorageEjectMedia, NotUsed, 0, NotUsed, 0, pBytesReturned, IntPtr.Zero)
    End Function

    ''' <summary>
    ''' Retracts the media. This only works on devices with motorized
    ''' media retract.
    ''' </summary>
    ''' <param name="accessToken">Drive to have the media retracted.</param>
    ''' <returns>System.Boolean True on success, false on failure.</returns>
    Private Shared Function LoadMedia(ByVal accessToken As IntPtr) As Boolean
        Dim bytesReturned As Integer
        Dim NotUsed As IntPtr
        Return DeviceIoControl(accessToken, ControlCode.StorageLoadMedia, NotUsed, 0, NotUsed, 0, bytesReturned, NotUsed)
    End Function

    ''' <summary>
    ''' Ejects the media from the specified drive letter. Drive must
    ''' be removable or an exception will be thrown. If no media is
    ''' found or the drive is not currently "ready" for use the system
    ''' will prompt the user to insert a disc and/or loop forever.
    ''' Consider forcing the drive ready by using the IsDriveReady
    ''' method. This is a synchronus blocking function.
    ''' </summary>
    ''' <param name="Drive">The drive letter to eject (A,B,C,D,E,F etc)</param>
    ''' <returns>True on success, false on failure.</returns>
    Public Shared Function Eject(ByVal Drive As String, ByVal Message As ActiveMessage) As Boolean
        Dim accessToken As IntPtr
        ' Since closeHandle is called at the exit there is no need to call CloseHandle before
        ' returning. This might lead to bugs if code is added that might cause another return to occur.
        Dim info As IO.DriveInfo = New IO.DriveInfo(Drive)
        Dim Done As Boolean = False
        Dim Success As Boolean = False

        Try
            Message.Message(String.Format(_Resources(ResourceIndex.OpenDrive), Drive))
            accessToken = OpenVolume(info)
            Message.Message(String.Format(_Resources(ResourceIndex.DriveLockAndLogOff), Drive))
            If Not LockVolume(accessToken, Drive) Then
                Message.Message(String.Format(_Resources(ResourceIndex.DriveUnlockFailed), Drive))
                Exit Try
            End If
            If Not DismountVolume(accessToken) Then
                Message.Message(String.Format(_Resources(ResourceIndex.DriveUnlockFailed), Drive))
                Exit Try
            End If
            Message.Message(String.Format(_Resources(ResourceIndex.EjectDrive), Drive))
            If Not PreventRemovalOfVolume(accessToken, False) Then
                Message.Message(String.Format(_Resources(ResourceIndex.DriveEjectFailed), Drive))
                Exit Try
            End If
            If Not EjectMedia(accessToken) Then
                Message.Message(String.Format(_Resources(ResourceIndex.DriveEjectFailed), Drive))
                Exit Try
            End If
            Success = True
            Message.Message(String.Format(_Resources(ResourceIndex.DriveSuccessfullyEjected), Drive))
        Catch ex As Exception
            RenraRia.MessageBox.Message.Show(ex.Message, String.Format(_Resources(ResourceIndex.EjectDrive), Drive), RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
        Finally
            If Success Then
                Message.Message(String.Format(_Resources(ResourceIndex.GiveDriveFree), Drive))
            End If
            If Not CloseHandle(accessToken) Then Success = False
        End Try
        Return Success
    End Function

    ''' <summary>
    ''' Ejects the media from the specified drive letter. Drive must be
    ''' removable or an exception will be thrown. If no media is found or
    ''' the drive is not currently "ready" for use the system will prompt
    ''' the user to insert a disc and/or loop forever. Consider forcing the
    ''' drive ready by using the IsDriveReady method. This is a synchronous
    ''' blocking function.
    ''' </summary>
    ''' <param name="Drive">The drive letter to eject (A,B,C,D,E,F etc)</param>
    ''' <returns>True on success, false on failure.</returns>
    Public Shared Function Eject(ByVal Drive As String) As Boolean
        Dim accessToken As IntPtr
        ' Since closeHandle is called at the exit there is no need to call CloseHandle before
        ' returning. This might lead to bugs if code is added that might cause another return to occur.
        Dim info As IO.DriveInfo = New IO.DriveInfo(Drive)
        Dim Done As Boolean = False
        Dim Success As Boolean = False

        Try
            accessToken = OpenVolume(info)
            If Not LockVolume(accessToken, Drive) Then
                Exit Try
            End If
            If Not DismountVolume(accessToken) Then
                Exit Try
            End If
            If Not PreventRemovalOfVolume(accessToken, False) Then
                Exit Try
            End If
            If Not EjectMedia(accessToken) Then
                Exit Try
            End If
            Success = True
        Finally
            If Not CloseHandle(accessToken) Then Success = False
        End Try
        Return Success
    End Function

    ''' <summary>
    ''' Loads the contents of the drive from the specified drive
    ''' letter. Drive must be removable or an exception will be thrown
    ''' and InternalIoError will be set to a non-zero value. If no media
    ''' is found or the drive is not currently "ready" for use the system
    ''' will prompt the user to insert a disc and/or loop forever. Consider
    ''' forcing the drive ready by using the IsDriveReady method.
    ''' </summary>
    ''' <param name="Drive">The drive letter to eject (A,B,C,D,E,F etc)</param>
    ''' <returns>True on success, false on failure.</returns>
    Private Shared Function Load(ByVal Drive As String) As Boolean
        Dim accessToken As IntPtr
        ' Since closeHandle is called at the exit there is no need to call CloseHandle before
        ' returning. This might lead to bugs if code is added that might cause another return to occur.
        Dim info As IO.DriveInfo = New IO.DriveInfo(Drive)
        Dim Success As Boolean = False

        Try
            accessToken = OpenVolume(info)
            If Not LoadMedia(accessToken) Then
                Exit Try
            End If
            Success = True
        Finally
            If Not CloseHandle(accessToken) Then Success = False
        End Try
        Return Success
    End Function

#Region "Active Message Event"
    ''' <summary>
    ''' Class sends MessageEvent for use by threading applications.
    ''' </summary>
    Public Class ActiveMessage
        Public Event MessageEvent(ByVal Message As String)

        ''' <summary>
        ''' Sends the state message for processing.
        ''' </summary>
        ''' <param name="Message">State message.</param>
        Public Sub Message(ByVal Message As String)
            RaiseEvent MessageEvent(Message)
        End Sub
    End Class
#End Region

#Region "Win32 API definitions to Eject removable media"
    ''' <summary>
    ''' Requested access rights to the device.
    ''' </summary>
    <Flags()>
    Public Enum AccessFlags As UInteger
        All = &H10000000UI
        Execute = &H20000000UI
        Write = &H40000000UI
        Read = &H80000000UI
    End Enum

    ''' <summary>
    ''' Defines values for resources used for localization data in a custom resource file for this class.
    ''' Also defins the resource name INI section.
    ''' </summary>
    Public Enum ResourceIndex
        ''' <summary>
        ''' #0: Drive is not removable; {0} is the drive name.
        ''' </summary>
        ExceptionNoRemovable = 0
        ''' <summary>
        ''' #1: Drive could not be opened; {0} is the error code.
        ''' </summary>
        ExceptionNotOpened = 1
        ''' <summary>
        ''' #2: Opening the drive; {0} is the drive.
        ''' </summary>
        OpenDrive = 2
        ''' <summary>
        ''' #3: Locking and dismounting the drive; {0} is the drive.
        ''' </summary>
        DriveLockAndLogOff = 3
        ''' <summary>
        ''' #4: Ejecting the drive; {0} is the drive.
        ''' </summary>
        EjectDrive = 4
        ''' <summary>
        ''' #5: Drive ejected; {0} is the drive.
        ''' </summary>
        DriveSuccessfullyEjected = 5
        ''' <summary>
        ''' #6: Eject failed; {0} is the drive.
        ''' </summary>
        DriveEjectFailed = 6
        ''' <summary>
        ''' #7: Lock or dismount failed; {0} is the drive.
        ''' </summary>
        DriveUnlockFailed = 7
        ''' <summary>
        ''' #8: Drive released to other processes; {0} is the drive.
        ''' </summary>
        GiveDriveFree = 8
        ''' <summary>
        ''' #9: Access denied.
        ''' </summary>
        AccessDenied = 9
    End Enum

    ''' <summary>
    ''' Each device driver defines its own device codes. For file systems, MountMgr, and disk class drivers, the
    ''' control codes can be concatenated following the macros in winioctl.h. System-supplied IOCTLs are defined as
    ''' strings and should be avoided: use the symbolic constants from winioctl.h.
    ''' </summary>
    Public Enum ControlCode
        ''' <summary>
        ''' Locks a volume if it is not in use. Beginning with Windows Vista, volumes can be locked when in use.
        ''' </summary>
        LockVolume = &H90018 '589848
        ''' <summary>
        ''' Invalidates the volume and dismounts it, allowing for a disk to change. Beginning with
        ''' Windows Vista, volumes can be dismounted when in use.
        ''' </summary>
        DismountVolume = &H90020 '589856
        ''' <summary>
        ''' Releases a lock previously acquired by an application with LockVolume.
        ''' </summary>
        UnlockVolume = &H9001C
        ''' <summary>
        '''Prevents or allows the removal of media from a storage device. 
        ''' </summary>
        StorageMediaRemoval = &H2D4804
        ''' <summary>
        ''' Support for this functionality is solely for removable media.
        ''' Requests that the device eject the media if the device supports removable media. If the device supports
        ''' media that can be ejected in software, the device driver prepares the media to be removed and then ejects 
        ''' it. If the device uses manual ejection (such as an eject button or latch), the device driver completes the 
        ''' request and sends WM_DEVICECHANGE messages to applications and device drivers.
        ''' </summary>
        StorageEjectMedia = &H2D4808 '2967560
        ''' <summary>
        ''' Applications send this request to load the media. For devices that support media that can be ejected in
        ''' software, the device driver prepares the media to be loaded in the device. The device driver does not 
        ''' access the storage media. Devices normally use this device control code with tape drives and other 
        ''' devices that have media that can be ejected in software.
        ''' </summary>
        StorageLoadMedia = &H2D480C
    End Enum

    ''' <summary>
    ''' Creates or opens a file or I/O device.
    ''' </summary>
    <Flags()>
    Public Enum FileFlagsAndAttributes
        NoFlags = 0
        ''' <summary>
        ''' When this attribute is set, it means that the file or directory is read-only. Applications can read the file
        ''' but cannot write to it or delete it
        ''' </summary>
        AttributeReadOnly = &H1
        ''' <summary>
        ''' When this attribute is set, it means that the file or directory is hidden. It is not included in an ordinary
        ''' directory listing
        ''' </summary>
        AttributeHidden = &H2
        ''' <summary>
        ''' When this attribute is set, it means that the file or directory is used as part of, or is used exclusively by
        ''' the operating system.
        ''' </summary>
        AttributeSystem = &H4
        ''' <summary>
        ''' When this attribute is set, it means that the file or directory is an archive file or directory. Applications
        ''' typically use this attribute to mark files for backup or removal.
        ''' </summary>
        AttributeArchive = &H20
        ''' <summary>
        ''' <strong>FILE_ATTRIBUTE_NORMAL</strong> is valid only if used alone.
        ''' A file that does not have other attributes set. This attribute is valid only when used alone.
        ''' </summary>
        AttributeNormal = &H80
        ''' <summary>
        ''' Indicates a temporary file. A temporary file contains data that is needed while an application is executing
        ''' but is not needed after the application is finished.
        ''' </summary>
        AttributeTemporary = &H100
        ''' <summary>
        ''' When this attribute is set, it means that the data of the file is not immediately available.
        ''' </summary>
        AttributeOffline = &H1000
        ''' <summary>
        ''' When this attribute is set, it means that the file or directory is encrypted. For a file, all data streams
        ''' in the file are encrypted. For a directory, encryption is the default for newly created files and 
        ''' subdirectories.
        ''' </summary>
        AttributeEncrypted = &H4000
        ''' <summary>
        ''' The file is being opened or created for a backup or restore operation. The system ensures that the calling
        ''' process overrides file security checks when the process has SE_BACKUP_NAME and SE_RESTORE_NAME 
        ''' privileges. The relevant access rights are granted as per opening the handle.
        ''' </summary>
        FlagBackupSemantics = &H2000000
        ''' <summary>
        ''' Indicates that the system should delete the file after all handles to the file are closed.
        ''' </summary>
        FlagDeleteOnClose = &H4000000
        ''' <summary>
        ''' Opens a file without intermediate buffering or caching. For more information, see the CreateFile Remarks
        ''' section.
        ''' </summary>
        FlagNoBuffering = &H20000000
        ''' <summary>
        ''' The file data is requested, but it should continue to be located in remote storage.
        ''' </summary>
        FlagOpenNoRecall = &H100000
        ''' <summary>
        ''' Normal reparse point processing does not occur; the reparse point itself is opened.
        ''' </summary>
        FlagOpenReparsePoint = &H200000
        ''' <summary>
        ''' The file or device is being opened or created for asynchronous I/O.
        ''' </summary>
        FlagOverlapped = &H40000000
        ''' <summary>
        ''' The files must be accessed using POSIX semantics by default or by using SetFileInformationByHandle.
        ''' All accesses to such a file will observe POSIX semantics, providing the behavior required for fully POSIX
        ''' compliant code.
        ''' </summary>
        FlagPosixSemantics = &H100000
        ''' <summary>
        ''' Indicates that the caller expects to access the file randomly and therefore the caller requires that the
        ''' file system does not need to perform readahead operations.
        ''' </summary>
        FlagRandomAccess = &H10000000
        FlagSequentialScan = &H8000000
        FlagSessionAware = &H800000
        ''' <summary>
        ''' Write operations go directly to disk without intermediate caching.
        ''' </summary>
        FlagWriteThrough = &H80000000
    End Enum

    ''' <summary>
    ''' An action to take on a file or device that exists or does not exist.
    ''' </summary>
    Public Enum CreationDisposition
        ''' <summary>
        ''' Creates a new file. The function fails if a specified file already exists.
        ''' </summary>
        CreateNew = 1
        ''' <summary>
        ''' Creates a new file, always. If the specified file already exists and is writable, the function
        ''' overwrites the file. The function fails if the specified file already exists and is hidden.
        ''' </summary>
        CreateAlways = 2
        ''' <summary>
        ''' Opens a file. The function fails if the file does not exist.
        ''' </summary>
        OpenExisting = 3
        ''' <summary>
        ''' Opens a file, always. If the specified file exists, the function succeeds. If the specified 
        ''' file does not exist, the function creates the file as if <see cref="CreateNew"/> was specified.
        ''' </summary>
        OpenAlways = 4
        ''' <summary>
        ''' Opens a file and truncates it so that its size is zero bytes. The function fails if the 
        ''' specified file does not exist.
        ''' </summary>
        TrucateExisting = 5
    End Enum

    ''' <summary>
    ''' The requested sharing mode of the object.
    ''' </summary>
    <Flags()>
    Public Enum ShareFlags
        ''' <summary>
        ''' This value denies all subsequent open operations for read, write, or delete access.
        ''' </summary>
        Exlcusive = 0
        ''' <summary>
        ''' This value allows subsequent open operations to succeed only if read access is requested.
        ''' </summary>
        Read = 1
        ''' <summary>
        ''' This value allows subsequent open operations to succeed only if write access is requested.
        ''' </summary>
        Write = 2
        ''' <summary>
        ''' This value allows subsequent delete operations to succeed.
        ''' </summary>
        Delete = 4
    End Enum
#End Region
End Class
End Namespace
