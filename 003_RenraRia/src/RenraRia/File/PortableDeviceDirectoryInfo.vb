' Wraps a folder object on a portable device as a DirectoryInfo, keyed by the device's object id.
' Either constructor checks its inputs, stores the id, and loads the object's device properties
' through WPDProperties.Create. It then takes the display name from the caller if one is given,
' otherwise from the device, and copies timestamps and attributes from the same property set.
Imports System.Diagnostics
Imports System.IO

Namespace RenraRia.File
<DebuggerDisplay("DirectoryInfo({_AccessType}): {FullName}")>
Public Class PortableDeviceDirectoryInfo
    Inherits DirectoryInfo

    ''' <summary>
    ''' Device object id, set once by either constructor and used as the lookup key for
    ''' WPDProperties.Create.
    ''' </summary>
    Protected _ID As String
    Sub New(Device As PortableDevices.PortableDevice, FolderObject As PortableDevices.PortableDeviceFolder)
        If Device Is Nothing Then Throw New ArgumentNullException("Directory!")
        If FolderObject Is Nothing Then Throw New ArgumentNullException("TempFolder!")
        If String.IsNullOrEmpty(FolderObject.Id) Then Throw New ArgumentNullException("This seems to be the only object with an empty Name! May be an alias.")

        _ID = FolderObject.Id
        Dim objectDetails = PortableDevices.PortableDevice.WPDProperties.Create(_ID, Device)

        ' A folder object with Name "DCIM" keeps "DCIM"; an empty Name falls back to the display
        ' name reported by the device.
        If String.IsNullOrEmpty(FolderObject.Name) Then
            _DisplayName = objectDetails.DisplayName
        Else
            _DisplayName = FolderObject.Name
        End If
        _AccessType = AccessType.PortableDevice
        ' The three copies run in order and any exception is discarded, so a failure on one leaves
        ' that value and the later ones at their defaults while construction still succeeds.
        Try
            CreationTime = objectDetails.DateTimeCreated
            LastWriteTime = objectDetails.DateTimeModified
            Attributes = objectDetails.Attributes
        Catch ex As Exception

        End Try
    End Sub


    Sub New(Device As PortableDevices.PortableDevice, ID As String, Optional DisplayName As String = Nothing)
        If Device Is Nothing Then Throw New ArgumentNullException("Directory!")
        ' An empty id is rejected before the device is queried.
        If String.IsNullOrEmpty(ID) Then Throw New ArgumentNullException("This seems to be the only object with an empty Name! May be an alias.")

        _ID = ID
        Dim objectDetails = PortableDevices.PortableDevice.WPDProperties.Create(_ID, Device)

        If String.IsNullOrEmpty(DisplayName) Then
            _DisplayName = objectDetails.DisplayName
        Else
            _DisplayName = DisplayName
        End If
        _AccessType = AccessType.PortableDevice
        Try
            CreationTime = objectDetails.DateTimeCreated
            LastWriteTime = objectDetails.DateTimeModified
            Attributes = objectDetails.Attributes
        Catch ex As Exception

        End Try
    End Sub
End Class
End Namespace
