Imports RenraRia.Picture.ColorProfile.ICC

Namespace RenraRia.Picture.ColorProfile
''' <summary>
''' Profile header
''' </summary>
''' <remarks>
''' References:\n
''' - [ICC.1:2004-10] - "Image technology colour management — Architecture, profile format, and data structure"
''' </remarks>
Public Class Header

    Protected _Init As Boolean = False

    ''' <summary>
    ''' Profile size in bytes
    ''' </summary>
    Protected _Size As Integer = 0

    Private _ColorManagementEngine As ColorManagementEngine = Nothing

    Private _Version As Version = Nothing

    Private _ProfileClass As ProfileClass = Nothing

    Private _SourceColorSpace As ColorSpace = Nothing

    Private _DestColorSpace As ColorSpace = Nothing

    Private _CreationTime As Date = Nothing

    Private _Signatur As FileSignature = Nothing

    Private _PrimaryPlattformSignature As PlatformSignature = Nothing

    Private _Flags As ProfileFlags = Nothing

    Private _DeviceManufacturer As Manufacturer = Nothing

    Private _DeviceModel As Device = Nothing

    Private _DeviceAttributes As DeviceAttributes = Nothing

    Private _VenderAttributes As ULong = Nothing

    Private _RenderIntent As RenderIntent = Nothing

    Private _DestWhitePoint As Double() = {}

    Private _ProfileCreator As Manufacturer = Nothing

    Private _ProfileID As ProfileID = Nothing

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="Data">Header data</param>
    Public Sub New(ByVal Data As Binary)
        If Data IsNot Nothing Then
            If Data.Count >= 128 Then
                If Data.ByteOrder <> ByteOrder.BigEndian Then Data.ByteOrder = ByteOrder.BigEndian

                _Size = Data.getInteger(0)

                _ColorManagementEngine = New ColorManagementEngine(Data.getASCIIZ(4, 4))

                _Version = New Version(CInt(Data.getByte(8)), CInt(Data.getByte(9)), CInt(Data.getByte(10)), CInt(Data.getByte(11)))

                _ProfileClass = New ProfileClass(Data.getASCIIZ(12, 4))

                _SourceColorSpace = New ColorSpace(Data.getASCIIZ(16, 4))
                _DestColorSpace = New ColorSpace(Data.getASCIIZ(20, 4))

                _CreationTime = GetDateTimeFromICCDate(Data, 24)

                _Signatur = New FileSignature(Data.getASCIIZ(36, 4))

                _PrimaryPlattformSignature = New PlatformSignature(Data.getASCIIZ(40, 4))

                _Flags = New ProfileFlags(Data.getUInteger(44))

                _DeviceManufacturer = New Manufacturer(Data.getASCIIZ(48, 4))
                _DeviceModel = New Device(Data.getASCIIZ(52, 4))

                _DeviceAttributes = New DeviceAttributes(Data.getUInteger(56))
                _VenderAttributes = CULng(Data.getUInteger(60)) << 4

                _RenderIntent = New RenderIntent(Data.getUInteger(64))

                _DestWhitePoint = GetXYZNumber(Data, 68)

                _ProfileCreator = New Manufacturer(Data.getASCIIZ(80, 4))

                _ProfileID = New ProfileID(Data.getASCIIZ(84, 4))

                _Init = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns a textual representation of the object
    ''' </summary>
    ''' <returns>Textual representation of the object</returns>
    Public Function DebugString() As String
        Dim s As System.Text.StringBuilder = New System.Text.StringBuilder

        s.AppendLine(String.Format("Header->Size = ""0x{0:x8}""", _Size))

        s.AppendLine(String.Format("Header->ColorManagementEngine = ""{0}""", _ColorManagementEngine.Description))

        s.AppendLine(String.Format("Header->Version = ""{0}""", _Version.ToString()))

        s.AppendLine(String.Format("Header->ProfileClass = ""{0}""", _ProfileClass.Description))

        s.AppendLine(String.Format("Header->SourceColorSpace = ""{0}""", _SourceColorSpace.Description))
        s.AppendLine(String.Format("Header->DestColorSpace = ""{0}""", _DestColorSpace.Description))

        s.AppendLine(String.Format("Header->CreationTime = ""{0}""", _CreationTime))

        s.AppendLine(String.Format("Header->Signatur = ""{0}""", _Signatur.Description))

        s.AppendLine(String.Format("Header->PrimaryPlattformSignature = ""{0}""", _PrimaryPlattformSignature.Description))

        s.AppendLine(String.Format("Header->Flags = ""{0}""", _Flags.Description))

        s.AppendLine(String.Format("Header->DeviceManufacturer = ""{0}""", _DeviceManufacturer.Description))
        s.AppendLine(String.Format("Header->DeviceModel = ""{0}""", _DeviceModel.Description))

        s.AppendLine(String.Format("Header->DeviceAttributes = ""{0}""", _DeviceAttributes.Description))
        s.AppendLine(String.Format("Header->VenderAttributes = ""{0}""", _VenderAttributes))

        s.AppendLine(String.Format("Header->RenderIntent = ""{0}""", _RenderIntent.Description))

        Try
            s.AppendLine(String.Format("Header->DestWhitePoint = ""({0}, {1}, {2})""", _DestWhitePoint(0), _DestWhitePoint(1), _DestWhitePoint(2)))
        Catch
        End Try

        s.AppendLine(String.Format("Header->ProfileCreator = ""{0}""", _ProfileCreator.Description))

        s.AppendLine(String.Format("Header->ProfileID = ""{0}""", ProfileID.Description))

        Return s.ToString()
    End Function

    ''' <summary>
    ''' Returns the initial state of the object
    ''' </summary>
    Public ReadOnly Property Init As Boolean
        Get
            Return _Init
        End Get
    End Property

    ''' <summary>
    ''' Profile size in bytes
    ''' </summary>
    Public ReadOnly Property Size As Integer
        Get
            Return _Size
        End Get
    End Property

    ''' <summary>
    ''' Preferred CMM (Color Management Module) type
    ''' </summary>
    ''' <remarks>
    ''' The preferred CMM shall be the CMM type registered in the ICC tag registry [9]. This field may be used to identify the preferred CMM to be used. If the preferred CMM is not found, the default system CMM is used.
    ''' </remarks>
    Public Property ColorManagementEngine As ColorManagementEngine
        Get
            Return _ColorManagementEngine
        End Get
        Set(ByVal value As ColorManagementEngine)
            _ColorManagementEngine = value
        End Set
    End Property

    ''' <summary>
    ''' Profile version (Profile Version Field - BCD)
    ''' </summary>
    ''' <remarks>
    ''' Version format (from MSB to LSB):
    ''' - major revision in 8-bit binary
    ''' - minor revision and bug fix revision (one decimal each one)
    ''' - 4 byte reserved for bug fix revision (done in ICC 4.2 spec update) Format is x.y.z.0 (z is a BCD digit)
    ''' 
    ''' The following is an example of how the Profile Version Field is encoded fora version 2.3.0*:
    ''' Left most byte (byte 0) Version 2.3.0.0 ::= 02h
    ''' Next byte (byte 1) Version 2.3.0.0 ::= 30h
    ''' Next byte (byte 2) Version 2.3.0.0 ::= 00h
    ''' Next byte (byte 3) Version 2.3.0.0 ::= 00h
    ''' </remarks>
    Public Property Version As Version
        Get
            Return _Version
        End Get
        Set(ByVal value As Version)
            _Version = value
        End Set
    End Property

    ''' <summary>
    ''' Profile/device class
    ''' </summary>
    Public Property ProfileClass As ProfileClass
        Get
            Return _ProfileClass
        End Get
        Set(ByVal value As ProfileClass)
            _ProfileClass = value
        End Set
    End Property

    ''' <summary>
    ''' Color space of data
    ''' </summary>
    ''' <remarks>
    ''' Only ColorSpace == PCS is allowed for a Device ProfileClass
    ''' </remarks>
    Public Property SourceColorSpace As ColorSpace
        Get
            Return _SourceColorSpace
        End Get
        Set(ByVal value As ColorSpace)
            _SourceColorSpace = value
        End Set
    End Property

    ''' <summary>
    ''' Profile connection space (PCS)
    ''' <remarks>
    ''' PCS shall currently be either XYZ or L*a*b*.
    ''' </remarks>
    ''' </summary>
    Public Property DestColorSpace As ColorSpace
        Get
            Return _DestColorSpace
        End Get
        Set(ByVal value As ColorSpace)
            _DestColorSpace = value
        End Set
    End Property

    ''' <summary>
    ''' Date and time (Date and Time Field)
    ''' </summary>
    Public Property CreationTime As Date
        Get
            Return _CreationTime
        End Get
        Set(ByVal value As Date)
            _CreationTime = value
        End Set
    End Property

    ''' <summary>
    ''' File signatur
    ''' </summary>
    Public Property Signatur As FileSignature
        Get
            Return _Signatur
        End Get
        Set(ByVal value As FileSignature)
            _Signatur = value
        End Set
    End Property

    ''' <summary>
    ''' Primary platform signature
    ''' </summary>
    ''' <remarks>
    ''' The primary platform for which this profile was created. If the profile is intended to be embedded, ICC recommends that this entry be used to reflect the primary platform for the embedding system. It is recommended that applications processing embedded profiles use this data in place of the target that resides in any embedding system.
    ''' </remarks>
    Public Property PrimaryPlattformSignature As PlatformSignature
        Get
            Return _PrimaryPlattformSignature
        End Get
        Set(ByVal value As PlatformSignature)
            _PrimaryPlattformSignature = value
        End Set
    End Property

    ''' <summary>
    ''' Profile flags
    ''' </summary>
    ''' <remarks>
    ''' Bit positions within this 32-bit word shall be numbered in accordance with IEC 61966-3. In this numbering scheme, bit number 0 shall be the least significant bit
    ''' \n
    ''' Bit 0: Embedded profile [0: not embedded][1: embedded in file]
    ''' Bit 1: Profile can be used independently from the embedded color data [0: cannot][1: can]
    ''' Bits 2 to 31: Reserved, shall be set to zero
    ''' </remarks>
    Public Property Flags As ProfileFlags
        Get
            Return _Flags
        End Get
        Set(ByVal value As ProfileFlags)
            _Flags = value
        End Set
    End Property

    ''' <summary>
    ''' Device manufacturer of profile
    ''' </summary>
    Public Property DeviceManufacturer As Manufacturer
        Get
            Return _DeviceManufacturer
        End Get
        Set(ByVal value As Manufacturer)
            _DeviceManufacturer = value
        End Set
    End Property

    ''' <summary>
    ''' Device model of profile
    ''' </summary>
    Public Property DeviceModel As Device
        Get
            Return _DeviceModel
        End Get
        Set(ByVal value As Device)
            _DeviceModel = value
        End Set
    End Property

    ''' <summary>
    ''' Device attributes
    ''' </summary>
    ''' <remarks>
    ''' Bit positions within this 64-bit word shall be numbered in accordance with IEC 61966-3. In this numbering scheme, bit number 0 shall be the least significant bit
    ''' \n
    ''' Bits 0 to 31 are device specific
    ''' Bit 32: Reflective or transmissive [0: Reflective][1: Transparency]
    ''' Bit 33: Glossy or matte [0: Glossy][1: Matte]
    ''' Bits 34 to 63: Reserved, shall be set to zero 
    ''' </remarks>
    Public Property DeviceAttributes As DeviceAttributes
        Get
            Return _DeviceAttributes
        End Get
        Set(ByVal value As DeviceAttributes)
            _DeviceAttributes = value
        End Set
    End Property

    ''' <summary>
    ''' Vender attributes
    ''' </summary>
    ''' <remarks>
    ''' Bits 64 to 87 are currently defined in IEC 61966-12-1; other bits are reserved, shall be set to zero
    ''' </remarks>
    Public Property VenderAttributes As ULong
        Get
            Return _VenderAttributes
        End Get
        Set(ByVal value As ULong)
            _VenderAttributes = value
        End Set
    End Property

    ''' <summary>
    ''' Rendering intent
    ''' </summary>
    Public Property RenderIntent As RenderIntent
        Get
            Return _RenderIntent
        End Get
        Set(ByVal value As RenderIntent)
            _RenderIntent = value
        End Set
    End Property

    ''' <summary>
    ''' The XYZ values of thepreferred illuminant of the encoding device or the device of original intent
    ''' </summary>
    Public Property DestWhitePoint As Double()
        Get
            Return _DestWhitePoint
        End Get
        Set(ByVal value As Double())
            _DestWhitePoint = value
        End Set
    End Property

    ''' <summary>
    ''' Profile creator
    ''' </summary>
    Public Property ProfileCreator As Manufacturer
        Get
            Return _ProfileCreator
        End Get
        Set(ByVal value As Manufacturer)
            _ProfileCreator = value
        End Set
    End Property

    ''' <summary>
    ''' Profile ID
    ''' </summary>
    Public Property ProfileID As ProfileID
        Get
            Return _ProfileID
        End Get
        Set(ByVal value As ProfileID)
            _ProfileID = value
        End Set
    End Property

End Class
End Namespace
