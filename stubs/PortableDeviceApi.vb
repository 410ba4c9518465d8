' Stand-in: the Windows Portable Devices COM interop (PortableDeviceApiLib, PortableDeviceTypesLib) is not to be had
' here. A portable device is a device: this stand-in finds none. The device manager lists no devices, opening a device
' fails as for a device that is not connected, and a property bag (PortableDeviceValuesClass) keeps the values set into it.
' Only the members that RenraRia.PortableDevices calls are here.

Namespace PortableDeviceApiLib

    Public Structure _tagpropertykey
        Public fmtid As Guid
        Public pid As UInteger
    End Structure

    ''' <summary>PROPVARIANT: here the managed value itself.</summary>
    Public Structure tag_inner_PROPVARIANT
        Public Value As Object
    End Structure

    Public Interface IPortableDeviceValues
        Sub GetStringValue(ByRef key As _tagpropertykey, ByRef pValue As String)
        Sub SetStringValue(ByRef key As _tagpropertykey, ByVal Value As String)
        Sub GetGuidValue(ByRef key As _tagpropertykey, ByRef pValue As Guid)
        Sub GetUnsignedIntegerValue(ByRef key As _tagpropertykey, ByRef pValue As UInteger)
        Sub SetUnsignedLargeIntegerValue(ByRef key As _tagpropertykey, ByVal Value As ULong)
        Sub GetBoolValue(ByRef key As _tagpropertykey, ByRef pValue As Integer)
        Sub GetValue(ByRef key As _tagpropertykey, ByRef pValue As tag_inner_PROPVARIANT)
    End Interface

    Public Interface IPortableDeviceKeyCollection
        Sub GetCount(ByRef pcElems As UInteger)
    End Interface

    Public Interface IEnumPortableDeviceObjectIDs
        Sub [Next](ByVal cObjects As UInteger, ByRef pObjIDs As String, ByRef pcFetched As UInteger)
    End Interface

    Public Interface IPortableDeviceProperties
        Sub GetSupportedProperties(ByVal pszObjectID As String, ByRef ppKeys As IPortableDeviceKeyCollection)
        Sub GetValues(ByVal pszObjectID As String, ByVal pKeys As IPortableDeviceKeyCollection, ByRef ppValues As IPortableDeviceValues)
    End Interface

    Public Interface IStream
    End Interface

    Public Interface IPortableDeviceResources
        Sub GetStream(ByVal pszObjectID As String, ByRef key As _tagpropertykey, ByVal dwMode As UInteger, ByRef pdwOptimalBufferSize As UInteger, ByRef ppStream As IStream)
    End Interface

    Public Interface IPortableDeviceContent
        Sub EnumObjects(ByVal dwFlags As UInteger, ByVal pszParentObjectID As String, ByVal pFilter As IPortableDeviceValues, ByRef ppenum As IEnumPortableDeviceObjectIDs)
        Sub Properties(ByRef ppProperties As IPortableDeviceProperties)
        Sub Transfer(ByRef ppResources As IPortableDeviceResources)
    End Interface

    Public Interface IPortableDevice
        Sub Open(ByVal pszPnPDeviceID As String, ByVal pClientInfo As IPortableDeviceValues)
        Sub Content(ByRef ppContent As IPortableDeviceContent)
        Sub Close()
    End Interface

    Public Interface PortableDeviceManager
        Sub GetDevices(ByRef pPnPDeviceIDs As String, ByRef pcPnPDeviceIDs As UInteger)
        Sub RefreshDeviceList()
    End Interface

    ''' <summary>Lists no device.</summary>
    Public Class PortableDeviceManagerClass
        Implements PortableDeviceManager

        ''' <summary>
        ''' Sets only the count, always to zero, and leaves pPnPDeviceIDs as it was passed. The real
        ''' manager reports the number of connected devices and, when given room, fills in their
        ''' IDs.
        ''' </summary>
        Public Sub GetDevices(ByRef pPnPDeviceIDs As String, ByRef pcPnPDeviceIDs As UInteger) Implements PortableDeviceManager.GetDevices
            pcPnPDeviceIDs = 0
        End Sub

        ''' <summary>
        ''' Empty body. The real manager rescans the connected devices here, so a device attached
        ''' later would then be listed; in this stub GetDevices still reports zero.
        ''' </summary>
        Public Sub RefreshDeviceList() Implements PortableDeviceManager.RefreshDeviceList
        End Sub
    End Class

    ''' <summary>A device that cannot be opened, as one that is not connected.</summary>
    Public Class PortableDeviceClass
        Implements IPortableDevice

        Public Sub Open(ByVal pszPnPDeviceID As String, ByVal pClientInfo As IPortableDeviceValues) Implements IPortableDevice.Open
            Throw New ArgumentException("No portable device is connected: " & pszPnPDeviceID, NameOf(pszPnPDeviceID))
        End Sub

        Public Sub Content(ByRef ppContent As IPortableDeviceContent) Implements IPortableDevice.Content
            Throw New InvalidOperationException("No portable device is open.")
        End Sub

        ''' <summary>
        ''' Does nothing, since Open never succeeds here. The real call releases the connection that
        ''' Open made.
        ''' </summary>
        Public Sub Close() Implements IPortableDevice.Close
        End Sub
    End Class

End Namespace

Namespace PortableDeviceTypesLib

    ''' <summary>A property bag: keeps the values set into it by key.</summary>
    Public Class PortableDeviceValuesClass
        Implements PortableDeviceApiLib.IPortableDeviceValues

        Private ReadOnly _Values As New Dictionary(Of PortableDeviceApiLib._tagpropertykey, Object)

        Private Function Read(ByRef key As PortableDeviceApiLib._tagpropertykey) As Object
            Dim v As Object = Nothing
            If Not _Values.TryGetValue(key, v) Then Throw New Collections.Generic.KeyNotFoundException("Property not set.")
            Return v
        End Function

        Public Sub GetStringValue(ByRef key As PortableDeviceApiLib._tagpropertykey, ByRef pValue As String) Implements PortableDeviceApiLib.IPortableDeviceValues.GetStringValue
            pValue = CStr(Read(key))
        End Sub

        Public Sub SetStringValue(ByRef key As PortableDeviceApiLib._tagpropertykey, ByVal Value As String) Implements PortableDeviceApiLib.IPortableDeviceValues.SetStringValue
            _Values(key) = Value
        End Sub

        Public Sub GetGuidValue(ByRef key As PortableDeviceApiLib._tagpropertykey, ByRef pValue As Guid) Implements PortableDeviceApiLib.IPortableDeviceValues.GetGuidValue
            pValue = CType(Read(key), Guid)
        End Sub

        Public Sub GetUnsignedIntegerValue(ByRef key As PortableDeviceApiLib._tagpropertykey, ByRef pValue As UInteger) Implements PortableDeviceApiLib.IPortableDeviceValues.GetUnsignedIntegerValue
            pValue = CUInt(Read(key))
        End Sub

        Public Sub SetUnsignedLargeIntegerValue(ByRef key As PortableDeviceApiLib._tagpropertykey, ByVal Value As ULong) Implements PortableDeviceApiLib.IPortableDeviceValues.SetUnsignedLargeIntegerValue
            _Values(key) = Value
        End Sub

        Public Sub GetBoolValue(ByRef key As PortableDeviceApiLib._tagpropertykey, ByRef pValue As Integer) Implements PortableDeviceApiLib.IPortableDeviceValues.GetBoolValue
            pValue = CInt(Read(key))
        End Sub

        Public Sub GetValue(ByRef key As PortableDeviceApiLib._tagpropertykey, ByRef pValue As PortableDeviceApiLib.tag_inner_PROPVARIANT) Implements PortableDeviceApiLib.IPortableDeviceValues.GetValue
            pValue.Value = Read(key)
        End Sub
    End Class

End Namespace
