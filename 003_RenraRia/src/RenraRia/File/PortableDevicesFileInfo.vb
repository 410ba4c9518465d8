' Represents a file on a portable device as a FileInfo whose base name is the device's unique
' object id. A friendly name read from the device is shown instead through Name and Extension. The
' id-only constructor opens a connection just long enough to read that name and falls back to the
' id when the read is not possible. Attributes are queried from the device on every read, while
' the remaining overrides pass straight through to the base class.
Imports System.IO

Namespace RenraRia.File
Public Class PortableDevicesFileInfo
    Inherits FileInfo

    ''' <summary>
    ''' Nothing or empty makes Name and Extension fall back to the base name, which is the device
    ''' id.
    ''' </summary>
    Protected _FriendlyName As String

    Protected _Device As PortableDevices.PortableDevice

    ' Specify both name and device
    Sub New(Name As String, Ext As String, Device As PortableDevices.PortableDevice)
        MyBase.New(Name, Ext, AccessType.PortableDevice, Nothing, Device)

        _Device = Device
        _Directory = GetParentFolder()
    End Sub


    ' Only specify device - Name should be the unique ID on the device.
    Sub New(Name As String, Device As PortableDevices.PortableDevice)

        ' The base object is built as local with no device; the portable access type and stream
        ' helper are applied only after the checks below pass.
        MyBase.New(Name, Nothing, AccessType.Local, Nothing, Nothing)

        _Device = Device

        If Name Is Nothing Then Throw New ArgumentNullException("Name") ' UID Should not be nothing
        If _Device Is Nothing Then Throw New ArgumentNullException("Directory: " & Name) ' Device should not be nothing
        StreamHelper = _Device
        _AccessType = AccessType.PortableDevice

        ' The device is queried only when Connect succeeds, and Finally disconnects even if the
        ' property read throws.
        If _Device.Connect Then
            Try
                ' Not actual ObjectID, but rather the UID for the device
                Dim props = PortableDevices.PortableDevice.WPDProperties.CreatePortableDeviceNativeContent(_Device)
                Dim objectDetails = PortableDevices.PortableDevice.WPDProperties.Create(Name, props)

                _FriendlyName = objectDetails.OriginalName
            Catch ex As Exception
                ' If the lookup fails, Name reports the raw id, for example the id string itself,
                ' rather than a file name.
                _FriendlyName = Name
            Finally
                _Device.DisConnect()
            End Try
        Else
            _FriendlyName = Name
        End If

        _Directory = GetParentFolder()
    End Sub

    Private Function GetParentFolder() As DirectoryInfo

    End Function

    ''' <summary>
    ''' Returns the extension of the file represented by the current FileInfo object.
    ''' </summary>
    Public Overrides ReadOnly Property Extension As String
        Get
            ' Without a friendly name the whole base name is returned as is.
            If String.IsNullOrEmpty(_FriendlyName) Then Return MyBase.Name
            ' A friendly name of "IMG_001.jpg" yields ".jpg".
            Return System.IO.Path.GetExtension(_FriendlyName)
        End Get
    End Property

    ''' <summary>
    ''' Gets the name of the file.
    ''' </summary>
    Public Overrides ReadOnly Property Name As String
        Get
            If String.IsNullOrEmpty(_FriendlyName) Then Return MyBase.Name
            Return _FriendlyName
        End Get
    End Property

    Public Overrides Property Attributes As FileAttributes
        Get
            ' Each read builds a fresh property source and looks up the base name (the id) without
            ' calling Connect. The setter below writes only to the base class, so a set value is
            ' not what this getter returns.
            Dim props = PortableDevices.PortableDevice.WPDProperties.CreatePortableDeviceNativeContent(_Device)
            Dim objectDetails = PortableDevices.PortableDevice.WPDProperties.Create(MyBase.Name, props)
            Return objectDetails.Attributes
        End Get
        Set(value As FileAttributes)
            MyBase.Attributes = value
        End Set
    End Property


    Public Overrides Property Directory As DirectoryInfo
        Get
            Return MyBase.Directory
        End Get
        Set(value As DirectoryInfo)
            MyBase.Directory = value
        End Set
    End Property

    Public Overrides Property CreationTime As Date
        Get
            Return MyBase.CreationTime
        End Get
        Set(value As Date)
            MyBase.CreationTime = value
        End Set
    End Property

    Public Overrides Property LastWriteTime As Date
        Get
            Return MyBase.LastWriteTime
        End Get
        Set(value As Date)
            MyBase.LastWriteTime = value
        End Set
    End Property

End Class
End Namespace
