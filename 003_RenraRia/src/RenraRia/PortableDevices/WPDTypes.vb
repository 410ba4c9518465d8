' Defines numeric identifiers for Windows Portable Devices: property id enums for device, object,
' functional-object and storage properties, an item kind for files and folders, and the HRESULT
' error codes that MTP and Win32 calls on a device can return. The property enums are UInteger
' because they hold the pid part of a property key, while MTPErrorCodes is Integer so its error
' values, whose top bit is set, are negative in the same way as a .NET HResult.
Namespace RenraRia.PortableDevices
#Region " IDs "
    'https://msdn.microsoft.com/en-us/library/windows/desktop/dd378454(v=vs.85).aspx
    Public Enum PIDDevicePropertiesV1 As UInteger
        ''' <summary>
        ''' Numbering starts at 2 in every PID enum here; each value is only the pid half of a WPD
        ''' property key and names a property only together with its category GUID, which these
        ''' enums do not carry.
        ''' </summary>
        WPD_DEVICE_SYNC_PARTNER = 2
        WPD_DEVICE_FIRMWARE_VERSION = 3
        WPD_DEVICE_POWER_LEVEL = 4
        WPD_DEVICE_POWER_SOURCE = 5
        WPD_DEVICE_PROTOCOL = 6
        WPD_DEVICE_MANUFACTURER = 7
        WPD_DEVICE_MODEL = 8
        WPD_DEVICE_SERIAL_NUMBER = 9
        WPD_DEVICE_SUPPORTS_NON_CONSUMABLE = 10
        WPD_DEVICE_DATETIME = 11
        WPD_DEVICE_FRIENDLY_NAME = 12
        WPD_DEVICE_SUPPORTED_DRM_SCHEMES = 13
        WPD_DEVICE_SUPPORTED_FORMATS_ARE_ORDERED = 14
        WPD_DEVICE_TYPE = 15
        WPD_DEVICE_NETWORK_IDENTIFIER = 16
    End Enum
    'https://msdn.microsoft.com/en-us/library/dd378425(v=vs.85).aspx
    Public Enum PIDObjectName As UInteger
        ''' <summary>
        ''' Values 8 and 22 are skipped, so casting a nearby integer can give a number with no named
        ''' member.
        ''' </summary>
        WPD_OBJECT_ID = 2
        WPD_OBJECT_PARENT_ID = 3
        WPD_OBJECT_NAME = 4
        WPD_OBJECT_PERSISTENT_UNIQUE_ID = 5
        WPD_OBJECT_FORMAT = 6
        WPD_OBJECT_CONTENT_TYPE = 7
        WPD_OBJECT_ISHIDDEN = 9
        WPD_OBJECT_ISSYSTEM = 10
        WPD_OBJECT_SIZE = 11
        WPD_OBJECT_ORIGINAL_FILE_NAME = 12
        WPD_OBJECT_NON_CONSUMABLE = 13
        WPD_OBJECT_REFERENCES = 14
        WPD_OBJECT_KEYWORDS = 15
        WPD_OBJECT_SYNC_ID = 16
        WPD_OBJECT_IS_DRM_PROTECTED = 17
        WPD_OBJECT_DATE_CREATED = 18
        WPD_OBJECT_DATE_MODIFIED = 19
        WPD_OBJECT_DATE_AUTHORED = 20
        WPD_OBJECT_BACK_REFERENCES = 21
        WPD_OBJECT_CONTAINER_FUNCTIONAL_OBJECT_ID = 23
        WPD_OBJECT_GENERATE_THUMBNAIL_FROM_RESOURCE = 24
        WPD_OBJECT_HINT_LOCATION_DISPLAY_NAME = 25
        WPD_OBJECT_CAN_DELETE = 26
        WPD_OBJECT_LANGUAGE_LOCALE = 27
    End Enum
    'https://msdn.microsoft.com/en-us/library/dd378424
    Public Enum PIDFuncObjProperties As UInteger
        WPD_FUNCTIONAL_OBJECT_CATEGORY = 2
    End Enum
    'https://msdn.microsoft.com/en-us/library/dd378618(v=vs.85).aspx
    Public Enum PIDStorage As UInteger
        WPD_STORAGE_TYPE = 2
        WPD_STORAGE_FILE_SYSTEM_TYPE = 3
        WPD_STORAGE_CAPACITY = 4
        WPD_STORAGE_FREE_SPACE_IN_BYTES = 5
        WPD_STORAGE_FREE_SPACE_IN_OBJECTS = 6
        WPD_STORAGE_DESCRIPTION = 7
        WPD_STORAGE_SERIAL_NUMBER = 8
        WPD_STORAGE_MAX_OBJECT_SIZE = 9
        WPD_STORAGE_CAPACITY_IN_OBJECTS = 10
        WPD_STORAGE_ACCESS_CAPABILITY = 11
    End Enum

    ''' <summary>
    ''' Unknown is zero, so a default-initialised ItemTypes variable reads as Unknown rather than
    ''' File.
    ''' </summary>
    Public Enum ItemTypes
        Unknown = 0
        File = 1
        Folder = 2
    End Enum
#End Region
    Public Enum MTPErrorCodes As Integer
        ''' <summary>
        ''' Zero is the HRESULT success code and the only non-negative member; every other literal
        ''' has its top bit set, so VB stores it as a negative Integer.
        ''' </summary>
        NoError = 0
        ''' <summary>
        ''' Members from here to Invalid_ServicePropCode share the 8004 high word and differ only in
        ''' their low word.
        ''' </summary>
        SessionNotOpen = &H80042003
        InvalidTransactionID = &H80042004
        OperationNotSupported = &H80042005
        ParameterNotSupported = &H80042006
        IncompleteTransfer = &H80042007
        InvalidStorageID = &H80042008
        InvalidObjectHandle = &H80042009
        DevicePropNotSupported = &H8004200A
        InvalidObjectFormatCode = &H8004200B
        PartialDeletion = &H80042012
        StoreNotAvailable = &H80042013
        SpecificationByFormatUnsupported = &H80042014
        NoValidObjectInfo = &H80042015
        InvalidCodeFormat = &H80042016
        UnknownVendorCode = &H80042017
        InvalidParentObject = &H8004201A
        InvalidDevicePropFormat = &H8004201B
        InvalidDevicePropValue = &H8004201C
        SessionAlreadyOpen = &H8004201E
        TransactionCancelled = &H8004201F
        SpecificationOfDestinationUnsupported = &H80042020
        Invalid_ObjectPropCode = &H8004A801
        Invalid_ObjectProp_Format = &H8004A802
        Invalid_ObjectProp_Value = &H8004A803
        Invalid_ObjectReference = &H8004A804
        Invalid_Dataset = &H8004A806
        Object_Too_Large = &H8004A809
        Invalid_ServiceID = &H8004A301
        Invalid_ServicePropCode = &H8004A302

        ''' <summary>
        ''' The 8007 group wraps Win32 error numbers in the low 16 bits, e.g. ERROR_FILE_NOT_FOUND
        ''' 80070002 carries Win32 code 2 and WSAETIMEDOUT 8007274C carries 10060.
        ''' </summary>
        ERROR_ACCESS_DENIED = &H80070005
        ERROR_ARITHMETIC_OVERFLOW = &H80070216
        ERROR_BUSY = &H800700AA
        ERROR_CANCELLED = &H800704C7
        ''' <summary>
        ''' ERROR_INVALID_DATATYPE is a different Win32 error with its own value, so do not confuse
        ''' the two names.
        ''' </summary>
        ERROR_DATATYPE_MISMATCH = &H8007065D
        ERROR_DEVICE_IN_USE = &H80070964
        ERROR_DEVICE_NOT_CONNECTE = &H8007048F
        ERROR_DIR_NOT_EMPTY = &H80070091
        ERROR_EMPTY = &H800710D2
        ERROR_FILE_NOT_FOUND = &H80070002
        ERROR_GEN_FAILURE = &H8007001F
        ERROR_INVALID_DATA = &H8007000D
        ERROR_INVALID_DATATYPE = &H8007070C
        ERROR_INVALID_FUNCTION = &H80070001
        ERROR_INVALID_OPERATION = &H800710DD
        ERROR_INVALID_PARAMETER = &H80070057
        ERROR_INVALID_TIME = &H8007076D
        ERROR_IO_DEVICE = &H8007045D
        ERROR_NOT_FOUND = &H80070490
        ERROR_NOT_READY = &H80070015
        ERROR_NOT_SUPPORTED = &H80070032
        ERROR_OPERATION_ABORTED = &H800703E3
        ERROR_READ_FAULT = &H8007001E
        ERROR_RESOURCE_NOT_AVAILABLE = &H8007138E
        ERROR_SEM_TIMEOUT = &H80070079
        ERROR_TIMEOUT = &H800705B4
        ERROR_UNSUPPORTED_TYPE = &H8007065E
        ERROR_WRITE_FAULT = &H8007001D
        WSAETIMEDOUT = &H8007274C
    End Enum
End Namespace
