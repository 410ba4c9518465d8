' Wraps a native image decoder library, choosing the 64-bit or 32-bit P/Invoke binding by pointer
' size, and exposes the decoded picture as a GDI+ Bitmap, a WPF BitmapSource or CMS bitmap data,
' along with metadata text and an EXIF Tiff object. Each constructor either reads its source into
' byte buffers or keeps file paths, then calls Info for the largest resolution; success sets
' _Init, which gates Width, Height, Pages, HasExif and ExifObject. The native decoder keeps the
' PCDInfo of the last Info call and sizes its renders from it, so Info must succeed before any
' Bitmap call. Shared localization state maps ResourceIndex names to the metadata labels used by
' Structure, and Dispose releases the native handle.
Imports System.IO
Imports System.Text
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports RenraRia.IO
Imports RenraRia.MessageBox
Imports RenraRia.Localization
Imports RenraRia.Picture.ColorProfile
Imports System.Runtime.InteropServices
Imports System.Windows.Media.Imaging

Namespace RenraRia.Picture
''' <summary>
''' The localization members read and write Shared fields, so a culture change made through one
''' instance changes the labels for every instance.
''' </summary>
Public Class PCD : Implements IDisposable, ILocalizationResource, MetaPicture

#Region "Imports & Declaratons"

#Region "Platform Compatibility"

	''' <summary>
	''' Set once in InitResources from LocalizationBase.LanguageResource; when it is Nothing,
	''' resource lookups fall back to the built-in tables of GetLocalResources.
	''' </summary>
	Private Shared WithEvents _LocalizationBase As LanguageResourceBase

#End Region

#Region "Localization"

	Public Shared Sub Test()
	End Sub

	''' <summary>
	''' Returns the built-in label table, one entry per ResourceIndex value in declaration order (20
	''' entries, indices 0 to 19), and writes the culture key of that table into ResultCultureName.
	''' The first branch is taken only when Strings.Left(CultureName, 2) equals the one-character
	''' key, so it matches only a name that is exactly that key; any other name, including Nothing,
	''' gets the second table.
	''' </summary>
	Public Shared Function GetLocalResources(CultureName As String, ByRef ResultCultureName As String) As String()

		If Strings.Left(CultureName, 2) = "e" Then
			ResultCultureName = "e"
			' Entry order must stay aligned with ResourceIndex and MetaDataPosition, because the
			' entries are read back by enum value, for example _Resources(pos) in Structure.
			Return New String(19) {
				"Bild Identifikation (IID)", 'ResourceIndex.SpecificationVersion
				"Software Einrichten (SA, Rev, UB, Digit INFO)", 'ResourceIndex.AuthoringSoftwareRelease
				"Bildaufnahmezeitpunkt (Tag)", 'ResourceIndex.ImageScanningTime
				"Bildverändungszeitpunkt (Tag)", 'ResourceIndex.ImageModificationTime
				"Bildmedium (IM)", 'ResourceIndex.ImageMedium
				"Product Type (IID)", 'ResourceIndex.ProductType
				"Hersteller (IPI) (Tag 271)", 'ResourceIndex.ScannerVendorIdentity
				"Produkt (IPI) (Tag 272)", 'ResourceIndex.ScannerProductIdentity
				"Firmware Version (IPI+AS) (Tag 305)", 'ResourceIndex.ScannerFirmwareRevision
				"Firmware Datum (IPI)", 'ResourceIndex.ScannerFirmwareDate
				"Seriennummer (IPI) (Tag 42033)", 'ResourceIndex.ScannerSerialNumber
				"Pixelabstand (Tag 37393)", 'ResourceIndex.ScannerPixelSize
				"Equipment Hersteller (DEI)", 'ResourceIndex.EquipmentManufacturer
				"Photo Fertigsteller (DEI) (Tag 42032)", 'ResourceIndex.PhotoFinisherName
				"SBA Version", 'ResourceIndex.SbaRevision
				"SBA Command", 'ResourceIndex.SbaCommand
				"SBA Film", 'ResourceIndex.SbaFilm
				"Copyrightstatus (COP)", 'ResourceIndex.CopyrightStatus
				"Copyrightmeldung (COP)", 'ResourceIndex.CopyrightFile
				"Kompressionsklasse (ICR)"} 'ResourceIndex.CompressionClass
		Else
			ResultCultureName = ""
			Return New String(19) {
				"", 'ResourceIndex.SpecificationVersion
				"", 'ResourceIndex.AuthoringSoftwareRelease
				"", 'ResourceIndex.ImageScanningTime
				"", 'ResourceIndex.ImageModificationTime
				"", 'ResourceIndex.ImageMedium
				"", 'ResourceIndex.ProductType
				"", 'ResourceIndex.ScannerVendorIdentity
				"", 'ResourceIndex.ScannerProductIdentity
				"", 'ResourceIndex.ScannerFirmwareRevision
				"", 'ResourceIndex.ScannerFirmwareDate
				"", 'ResourceIndex.ScannerSerialNumber
				"", 'ResourceIndex.ScannerPixelSize
				"", 'ResourceIndex.EquipmentManufacturer
				"", 'ResourceIndex.PhotoFinisherName
				"", 'ResourceIndex.SbaRevision
				"", 'ResourceIndex.SbaCommand
				"", 'ResourceIndex.SbaFilm
				"", 'ResourceIndex.CopyrightStatus
				"", 'ResourceIndex.CopyrightFile
				""} 'ResourceIndex.CompressionClass
		End If

	End Function

	''' <summary>
	''' Names come back in declaration order and are the keys that LoadLocalizationFromSection and
	''' SetCultureData match against.
	''' </summary>
	Public Shared Function ResourceNames() As String()
		Return [Enum].GetNames(GetType(ResourceIndex))
	End Function

	Private Shared ReadOnly _ResourceClassName As String = "PCD"

	Private Shared _CurrentCultureName As String

	''' <summary>
	''' Shared field initializers run in textual order, so _ResourceClassName is already set when
	''' InitResources reads it here; placing this line above it would pass Nothing as the section
	''' name.
	''' </summary>
	Private Shared _Resources() As String = InitResources()

	''' <summary>
	''' Looks up an INI section named after the class for the application culture. If the section is
	''' found, its values override the built-in defaults by name, and _CurrentCultureName becomes
	''' the culture name. Otherwise the built-in table is used, and _CurrentCultureName receives
	''' that table's key through the ByRef argument.
	''' </summary>
	Private Shared Function InitResources() As String()
		_LocalizationBase = LocalizationBase.LanguageResource
		Dim s As INI.Section
		Dim n As String = My.Application.Culture.Name
		If _LocalizationBase IsNot Nothing Then
			s = _LocalizationBase.LoadResourceDataSection(n, _ResourceClassName)
			If s IsNot Nothing Then
				_CurrentCultureName = n
				Return LanguageResourceBase.LoadLocalizationFromSection(s, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(n, Nothing))
			End If
		End If
		Return GetLocalResources(n, _CurrentCultureName)
	End Function

	Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
		Return _ResourceClassName
	End Function

	Public Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
		Return New String() {"e",
							 ""}
	End Function

	''' <summary>
	''' Before any culture has been recorded, derives the key from the first character of the
	''' application culture name.
	''' </summary>
	Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
		If _CurrentCultureName Is Nothing Then
			If My.Application.Culture.Name.StartsWith("e") Then
				Return "e"
			Else
				Return ""
			End If
		End If
		Return _CurrentCultureName
	End Function

	''' <summary>
	''' Always succeeds. Values is a copy of the shared table, so callers can edit it without
	''' changing the labels in use, and Names lists the ResourceIndex names in the same order.
	''' </summary>
	Private Function GetCultureData(ByVal CultureName As String, ByRef Names() As String, ByRef Values() As String) As Boolean Implements ILocalizationResource.GetCultureData
		Names = [Enum].GetNames(GetType(ResourceIndex))
		If _Resources Is Nothing Then
			Values = GetLocalResources(GetCurrentCultureName, Nothing)
		Else
			Values = CType(_Resources.Clone, String())
		End If
		Return True
	End Function

	''' <summary>
	''' Starts from the built-in table for CultureName and overwrites only the entries whose name
	''' parses as a ResourceIndex; unknown names are skipped, and Values must be at least as long as
	''' Names. The result replaces the shared table for all instances. Example: Names {"SbaFilm"}
	''' with Values {"Film"} changes entry 16 only.
	''' </summary>
	Private Function SetCultureData(ByVal CultureName As String, ByVal Names() As String, ByVal Values() As String) As Boolean Implements ILocalizationResource.SetCultureData
		Dim ri() As String = [Enum].GetNames(GetType(ResourceIndex))
		Dim Index As ResourceIndex
		Dim res() As String = GetLocalResources(CultureName, Nothing)
		For i As Integer = 0 To Names.GetUpperBound(0)
			If [Enum].TryParse(Names(i), Index) Then
				res(Index) = Values(i)
			End If
		Next i
		_CurrentCultureName = CultureName
		_Resources = res
		Return True
	End Function

	''' <summary>
	''' Tries the INI section for value first, and records the culture name only when that section
	''' loads. Without a section, the built-in table for value is used, and the ByRef argument
	''' stores that table's key, which may differ from value.
	''' </summary>
	Private Sub SetCurrentCultureName(value As String) Implements ILocalizationResource.SetCurrentCultureName
		Dim s As INI.Section
		If _LocalizationBase IsNot Nothing Then
			s = _LocalizationBase.LoadResourceDataSection(value, Me.GetResourceClassName)
			If s IsNot Nothing Then
				_Resources = LanguageResourceBase.LoadLocalizationFromSection(s, [Enum].GetNames(GetType(ResourceIndex)), PCD.GetLocalResources("", Nothing))
				If _Resources IsNot Nothing Then
					_CurrentCultureName = value
					Exit Sub
				End If
			End If
		End If
		_Resources = PCD.GetLocalResources(value, _CurrentCultureName)
	End Sub

#End Region

#Region "Structures, Enumerations, Constants, Variables"

	''' <summary>
	''' Resolution steps in ascending size. The numeric value (0 to 5) is passed unchanged to the
	''' native library as the page index. The code treats page 5 as needing IPE data, which is why
	''' the file Info clamps pages above 4 and Pages reports 5 without it.
	''' </summary>
	Public Enum PCDResolutions As Integer
		KodakBase16
		KodakBase4
		KodakBase
		Kodak4Base
		Kodak16Base
		Kodak64Base
	End Enum

	''' <summary>
	''' Return type of the native entry points, marshaled as a plain integer, so the member order
	''' must match the codes the library returns.
	''' </summary>
	Public Enum PCDResult As Integer
		OK
		Decoder_InitializationFailed
		Decoder_DestroyFailed
		Decoder_Null
		ValueOutOfRange
		Decoder_Error
		Decoder_NotInitialized
		NullPointerString
		NullString
	End Enum

	''' <summary>
	''' D50 is declared equal to D65, so both names carry the same value and the native library
	''' receives the same number for either; LightSource relies on this by handling only D65.
	''' </summary>
	Public Enum WhiteBalance As Integer
		D65
		D50 = D65
	End Enum

	''' <summary>
	''' Index numbers passed to the native MetaData call. They share the numbering of ResourceIndex,
	''' so a position also selects its label in _Resources.
	''' </summary>
	Public Enum MetaDataPosition As Integer
		SpecificationVersion = 0
		AuthoringSoftwareRelease 'Software Einrichten (SA, Rev, UB, Digit INFO)
		ImageScanningTime
		ImageModificationTime
		ImageMedium 'Bild Medium - z.B. Multisession CD-ROM, Kodak PCD Foto CD, ...
		ProductType
		ScannerVendorIdentity 'Kamera, Scanner Hersteller - IFD 0 Make (Tag 271 - ASCII)
		ScannerProductIdentity 'Kamera, Scanner Produkt - IFD 0 Model (Tag 272 - ASCII)
		ScannerFirmwareRevision 'Kamera, Scanner Firmware - IFD 0 Software (Tag 305 - ASCII)
		ScannerFirmwareDate
		ScannerSerialNumber 'Kamera, Scanner Seriennummer - Exif Camera Serial Number (Tag 42033 - UTF-8)
		ScannerPixelSize
		EquipmentManufacturer
		PhotoFinisherName
		SbaRevision
		SbaCommand
		SbaFilm
		CopyrightStatus
		CopyrightFile
		CompressionClass
	End Enum

	Public Enum ResourceIndex As Integer
		SpecificationVersion = 0
		AuthoringSoftwareRelease
		ImageScanningTime
		ImageModificationTime
		ImageMedium
		ProductType
		ScannerVendorIdentity
		ScannerProductIdentity
		ScannerFirmwareRevision
		ScannerFirmwareDate
		ScannerSerialNumber
		ScannerPixelSize
		EquipmentManufacturer
		PhotoFinisherName
		SbaRevision
		SbaCommand
		SbaFilm
		CopyrightStatus
		CopyrightFile
		CompressionClass
	End Enum

	''' <summary>
	''' Filled by the native Info calls. Sequential layout with Pack 1 makes it four consecutive
	''' 32-bit fields (16 bytes) that must match the native structure field for field. DigitizedTime
	''' holds seconds since the Unix epoch, as read by DecodeTime.
	''' </summary>
	<StructLayout(LayoutKind.Sequential, Pack:=1)> _
	Public Structure PCDInfo
		<MarshalAs(UnmanagedType.U4)> Public Width As UInt32
		<MarshalAs(UnmanagedType.U4)> Public Height As UInt32
		<MarshalAs(UnmanagedType.U4)> Public Orientation As UInt32
		<MarshalAs(UnmanagedType.U4)> Public DigitizedTime As UInt32
	End Structure

#End Region

#Region "DLL Definitions"

	''' <summary>
	''' Common base for the two bindings: it owns the native handle, caches the native string-buffer
	''' length, and keeps the PCDInfo from the last Info call, which Bitmap and BitmapSourceBPP16
	''' use for their sizes.
	''' </summary>
	Protected MustInherit Class PCDDecoder
		Implements IDisposable

		Protected _Handle As IntPtr
		''' <summary>
		''' Native string length from StringBufferLength, used to size every StringBuilder handed to
		''' the library.
		''' </summary>
		Protected _DLLStringLen As Integer
		''' <summary>
		''' Overwritten in the Finally block of every Info call, whether the call succeeds or not.
		''' </summary>
		Protected _PCDInfo As PCDInfo

		Public MustOverride Function ErrorMessage() As String
		Protected MustOverride Sub FreePCDHandle()

		Public MustOverride WriteOnly Property WhiteBalance As WhiteBalance
		Public MustOverride WriteOnly Property Monochrom As Boolean

		Protected MustOverride Function StringBufferLen() As Integer
		Public MustOverride Function Info(ByRef PictureInfo As PCDInfo, Page As UInt32, Buffer As IntPtr, BufferLength As Integer, IPEBuffer As IntPtr, IPELength As Integer) As PCDResult
		Public MustOverride Function Info(ByRef PictureInfo As PCDInfo, Page As UInt32, File As String, IPEFile As String) As PCDResult

		Public MustOverride Function MetaCount() As Integer
		Public MustOverride Function Meta(Index As Integer, ByRef Description As String, ByRef Value As String) As PCDResult
		Public MustOverride Function Bitmap() As Bitmap
		Public MustOverride Function BitmapSourceBPP16() As BitmapSource
		Public MustOverride Function DLLRenderBitmap(Red As IntPtr, Green As IntPtr, Blue As IntPtr, Alpha As IntPtr) As PCDResult
		Public MustOverride Function DLLRenderBitmap16(Red As IntPtr, Green As IntPtr, Blue As IntPtr, Alpha As IntPtr) As PCDResult

#Region " IDisposable Support "

		' To detect redundant calls
		Protected disposedValue As Boolean
		' IDisposable
		Protected Overridable Sub Dispose(disposing As Boolean)
			' FreePCDHandle runs only on the first Dispose. Both subclasses then zero _Handle, so
			' the members that check the handle return Decoder_NotInitialized, an empty message or
			' Nothing afterwards.
			If Not Me.disposedValue Then
				FreePCDHandle()
			End If
			Me.disposedValue = True
		End Sub

		Public Sub Dispose() Implements IDisposable.Dispose
			' Do not change this code. Put cleanup code in Dispose(disposing As Boolean) above.
			Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub

#End Region
	End Class

	''' <summary>
	''' Binding to the 64-bit library, chosen by the PCD constructors when IntPtr is 8 bytes. Most
	''' entry points are declared StdCall and PCDInfoFile is declared Cdecl; on x64 the runtime uses
	''' the single native calling convention either way.
	''' </summary>
	Protected Class PCDDecoder64
		Inherits PCDDecoder

		''' <summary>
		''' The externs are private; callers go through the overrides below, most of which check
		''' _Handle before calling.
		''' </summary>
		<DllImport("libpcd64.dll", EntryPoint:="PCDHandle", CallingConvention:=CallingConvention.StdCall)> Private Shared Function PCDHandle() As IntPtr
		End Function

		<DllImport("libpcd64.dll", EntryPoint:="FreeHandle", CallingConvention:=CallingConvention.StdCall)> Private Shared Function FreeHandle(Handle As IntPtr) As PCDResult
		End Function

		<DllImport("libpcd64.dll", EntryPoint:="ErrorMessage", CallingConvention:=CallingConvention.StdCall)> Private Shared Overloads Function ErrorMessage(Handle As IntPtr, Message As StringBuilder) As PCDResult
		End Function

		<DllImport("libpcd64.dll", EntryPoint:="SetWhiteBalance", CallingConvention:=CallingConvention.StdCall)> Private Shared Function SetWhiteBalance(Handle As IntPtr, Value As WhiteBalance) As PCDResult
		End Function

		<DllImport("libpcd64.dll", EntryPoint:="SetMonochrom", CallingConvention:=CallingConvention.StdCall)> Private Shared Function SetMonochrom(Handle As IntPtr, <MarshalAs(UnmanagedType.Bool)> Value As Boolean) As PCDResult
		End Function

		<DllImport("libpcd64.dll", EntryPoint:="StringBufferLength", CallingConvention:=CallingConvention.StdCall)> Private Shared Function StringBufferLength() As Integer
		End Function

		<DllImport("libpcd64.dll", EntryPoint:="PCDInfoBuffer", CallingConvention:=CallingConvention.StdCall)> Private Shared Function PCDInfoBuffer(Handle As IntPtr, ByRef Info As PCDInfo, Page As UInt32, Buffer As IntPtr, BufferLength As Integer, IPEBuffer As IntPtr, IPELength As Integer) As PCDResult
		End Function

		<DllImport("libpcd64.dll", EntryPoint:="PCDInfoFile", CallingConvention:=CallingConvention.Cdecl)> Private Shared Function PCDInfoFile(Handle As IntPtr, <MarshalAs(UnmanagedType.LPWStr)> File As String, <MarshalAs(UnmanagedType.LPWStr)> IPEFile As String, Page As UInt32, <MarshalAs(UnmanagedType.Struct)> ByRef Info As PCDInfo) As PCDResult
		End Function

		<DllImport("libpcd64.dll", EntryPoint:="MetaDataCount", CallingConvention:=CallingConvention.StdCall)> Private Shared Function MetaDataCount() As UInt32
		End Function

		<DllImport("libpcd64.dll", EntryPoint:="MetaData", CallingConvention:=CallingConvention.StdCall)> Private Shared Function MetaData(Handle As IntPtr, Index As Integer, Description As StringBuilder, Value As StringBuilder) As PCDResult
		End Function

		<DllImport("libpcd64.dll", EntryPoint:="RenderBitmap", CallingConvention:=CallingConvention.StdCall)> Private Shared Function RenderBitmap(Handle As IntPtr, Red As IntPtr, Green As IntPtr, Blue As IntPtr, Alpha As IntPtr) As PCDResult
		End Function

		<DllImport("libpcd64.dll", EntryPoint:="RenderBitmap16", CallingConvention:=CallingConvention.StdCall)> Private Shared Function RenderBitmap16(Handle As IntPtr, Red As IntPtr, Green As IntPtr, Blue As IntPtr, Alpha As IntPtr) As PCDResult
		End Function

		''' <summary>
		''' Throws when the library returns no handle. The PCD constructors create the decoder
		''' outside their Try, so this exception escapes the PCD constructor. StringBufferLength is
		''' queried once here.
		''' </summary>
		Public Sub New()
			_Handle = PCDHandle()
			If _Handle = IntPtr.Zero Then
				Throw New ApplicationException("")
			End If
			_DLLStringLen = StringBufferLength()
		End Sub

		Public Overrides Function ErrorMessage() As String
			If _Handle = IntPtr.Zero Then
				Return ""
			End If
			' The capacity is three times the library's string length, for example 768 characters
			' when it reports 256.
			Dim Msg As New StringBuilder(_DLLStringLen * 3)
			Dim r As PCDResult = ErrorMessage(_Handle, Msg)
			If r = PCDResult.OK Then Return Msg.ToString
			Return ""
		End Function

		''' <summary>
		''' Zeroing _Handle makes a second call a no-op and marks the decoder as unusable.
		''' </summary>
		Protected Overrides Sub FreePCDHandle()
			If _Handle = IntPtr.Zero Then Exit Sub
			FreeHandle(_Handle)
			_Handle = IntPtr.Zero
		End Sub

		Public Overrides WriteOnly Property Monochrom As Boolean
			Set(value As Boolean)
				If _Handle = IntPtr.Zero Then Exit Property
				SetMonochrom(_Handle, value)
			End Set
		End Property

		''' <summary>
		''' Without an IPE file, pages above 4 are lowered to 4, so a request for the largest
		''' resolution returns the next smaller one instead of failing. An IPEFile of Nothing is
		''' sent as an empty wide string, and a File of Nothing returns NullString without calling
		''' the library.
		''' </summary>
		Public Overrides Function Info(ByRef PictureInfo As PCDInfo, Page As UInt32, File As String, IPEFile As String) As PCDResult
			If _Handle = IntPtr.Zero Then
				Return PCDResult.Decoder_NotInitialized
			End If
			Try
				If Page > 4 Then
					If IPEFile Is Nothing Then
						Page = 4UI
					End If
				End If
				If File Is Nothing Then
					Return PCDResult.NullString
				End If
				If IPEFile Is Nothing Then
					IPEFile = ""
				End If
				Return PCDInfoFile(_Handle, File, IPEFile, Page, PictureInfo)
			Finally
				_PCDInfo = PictureInfo
			End Try
		End Function

		''' <summary>
		''' Buffer and IPEBuffer must stay pinned by the caller for the whole call; IntPtr.Zero with
		''' IPELength 0 means no IPE data. Unlike the file overload, this overload does not clamp
		''' the page.
		''' </summary>
		Public Overrides Function Info(ByRef PictureInfo As PCDInfo, Page As UInt32, Buffer As IntPtr, BufferLength As Integer, IPEBuffer As IntPtr, IPELength As Integer) As PCDResult
			If _Handle = IntPtr.Zero Then
				Return PCDResult.Decoder_NotInitialized
			End If
			Try
				Return PCDInfoBuffer(_Handle, PictureInfo, Page, Buffer, BufferLength, IPEBuffer, IPELength)
			Catch ex As AccessViolationException
				Message.Show(ex.Message, "Exception", eIcon.Exclamation, eButton.Ok, eButton.None, "")
			Catch ex As Exception
				Message.Show(ex.Message, "Exception", eIcon.Exclamation, eButton.Ok, eButton.None, "")
			Finally
				_PCDInfo = PictureInfo
			End Try
			Return PCDResult.Decoder_Error
		End Function

		Protected Overrides Function StringBufferLen() As Integer
			Return _DLLStringLen
		End Function

		Public Overrides WriteOnly Property WhiteBalance As WhiteBalance
			Set(value As WhiteBalance)
				If _Handle = IntPtr.Zero Then Exit Property
				SetWhiteBalance(_Handle, value)
			End Set
		End Property

		''' <summary>
		''' Description and Value receive whatever the library wrote into buffers of twice its
		''' string length. The native result r is not inspected, so OK is returned whenever a handle
		''' exists.
		''' </summary>
		Public Overrides Function Meta(Index As Integer, ByRef Description As String, ByRef Value As String) As PCDResult
			If _Handle = IntPtr.Zero Then Return PCDResult.Decoder_NotInitialized
			Dim d As New StringBuilder(_DLLStringLen * 2)
			Dim v As New StringBuilder(_DLLStringLen * 2)
			Dim r As PCDResult = MetaData(_Handle, Index, d, v)
			Description = d.ToString
			Value = v.ToString
			Return PCDResult.OK
		End Function

		''' <summary>
		''' Takes no handle, so it answers even after Dispose has freed the handle.
		''' </summary>
		Public Overrides Function MetaCount() As Integer
			Return CInt(MetaDataCount)
		End Function

		''' <summary>
		''' Returns Nothing until an Info call has left a nonzero Width and Height (CType(Nothing,
		''' UInteger) is 0). The pixel array is pinned so the native renderer can write into it
		''' while the GC runs. The result has 24 bits per pixel at 256 dpi, matching the DPI
		''' property.
		''' </summary>
		Public Overrides Function Bitmap() As Bitmap
			If _PCDInfo.Width = CType(Nothing, UInteger) OrElse _PCDInfo.Height = CType(Nothing, UInteger) Then Return Nothing
			If _Handle = IntPtr.Zero Then Return Nothing
			Dim res As New Bitmap(CInt(_PCDInfo.Width), CInt(_PCDInfo.Height), System.Drawing.Imaging.PixelFormat.Format24bppRgb)
			res.SetResolution(256.0F, 256.0F)
			Dim t(CInt(_PCDInfo.Width * _PCDInfo.Height * 3)) As Byte
			Dim bmd As System.Drawing.Imaging.BitmapData = Nothing
			Dim h As GCHandle
			Try
				h = GCHandle.Alloc(t, GCHandleType.Pinned)
				Dim pt As IntPtr = Marshal.UnsafeAddrOfPinnedArrayElement(t, 0)
				bmd = res.LockBits(New Rectangle(Point.Empty, res.Size), System.Drawing.Imaging.ImageLockMode.ReadWrite, res.PixelFormat)
				' GDI+ stores 24-bit pixels as blue, green, red, so red goes to byte offset 2,
				' green to 1 and blue to 0 of each pixel; IntPtr.Zero asks for no alpha channel.
				RenderBitmap(_Handle, IntPtr.Add(pt, 2), IntPtr.Add(pt, 1), IntPtr.Add(pt, 0), IntPtr.Zero)
				' Each row copies |Stride| bytes and advances the source offset by the same
				' amount. The destination pointer moves by the signed Stride, which also walks
				' bottom-up bitmaps in the right order.
				Dim l As Integer = Math.Abs(bmd.Stride)
				Dim j As Integer = 0
				Dim p As IntPtr = bmd.Scan0
				For i As Integer = 0 To CInt(_PCDInfo.Height - 1I)
					Marshal.Copy(t, j, p, l)
					j += l
					p += bmd.Stride
				Next
			Finally
				' Unpinning and UnlockBits happen even if rendering throws; the bitmap is returned
				' only when no exception escapes.
				If h.IsAllocated Then h.Free()
				If bmd IsNot Nothing Then res.UnlockBits(bmd)
				t = Nothing
			End Try
			Return res
		End Function

		''' <summary>
		''' 16-bit path with 6 bytes per pixel: red at offset 0, green at 2 and blue at 4, matching
		''' the byte order of PixelFormats.Rgb48. The stride is Width * 6, for example 4608 bytes
		''' for a 768-pixel row. BitmapSource.Create runs after unpinning because it reads the
		''' managed array itself.
		''' </summary>
		Public Overrides Function BitmapSourceBPP16() As BitmapSource
			If _PCDInfo.Width = CType(Nothing, UInteger) OrElse _PCDInfo.Height = CType(Nothing, UInteger) Then Return Nothing
			If _Handle = IntPtr.Zero Then Return Nothing
			Dim t(CInt(_PCDInfo.Width * _PCDInfo.Height * 6)) As Byte
			Dim bmd As System.Drawing.Imaging.BitmapData = Nothing
			Dim h As GCHandle
			Try
				h = GCHandle.Alloc(t, GCHandleType.Pinned)
				Dim pt As IntPtr = Marshal.UnsafeAddrOfPinnedArrayElement(t, 0)
				RenderBitmap16(_Handle, IntPtr.Add(pt, 0), IntPtr.Add(pt, 2), IntPtr.Add(pt, 4), IntPtr.Zero)
			Finally
				If h.IsAllocated Then h.Free()
			End Try
			Dim res As BitmapSource = BitmapSource.Create(CInt(_PCDInfo.Width), CInt(_PCDInfo.Height), 256.0R, 256.0R, System.Windows.Media.PixelFormats.Rgb48, Nothing, t, CInt(_PCDInfo.Width * 6))
			t = Nothing
			Return res
		End Function

		''' <summary>
		''' Pass-through for callers that render into their own memory. They choose the start
		''' address of each channel and must keep the target pinned and large enough for the size of
		''' the last Info call.
		''' </summary>
		Public Overrides Function DLLRenderBitmap(Red As IntPtr, Green As IntPtr, Blue As IntPtr, Alpha As IntPtr) As PCDResult
			If _Handle = IntPtr.Zero Then Return PCDResult.Decoder_NotInitialized
			Return RenderBitmap(_Handle, Red, Green, Blue, Alpha)
		End Function

		Public Overrides Function DLLRenderBitmap16(Red As IntPtr, Green As IntPtr, Blue As IntPtr, Alpha As IntPtr) As PCDResult
			If _Handle = IntPtr.Zero Then Return PCDResult.Decoder_NotInitialized
			Return RenderBitmap16(_Handle, Red, Green, Blue, Alpha)
		End Function
	End Class

	''' <summary>
	''' Binding to the 32-bit library, with Cdecl on every entry point. This must match how that
	''' library exports its functions; otherwise the stack is left unbalanced after each call.
	''' </summary>
	Protected Class PCDDecoder32
		Inherits PCDDecoder

		<DllImport("libpcd32.dll", EntryPoint:="PCDHandle", CallingConvention:=CallingConvention.Cdecl)> Private Shared Function PCDHandle() As IntPtr
		End Function

		<DllImport("libpcd32.dll", EntryPoint:="FreeHandle", CallingConvention:=CallingConvention.Cdecl)> Private Shared Function FreeHandle(Handle As IntPtr) As PCDResult
		End Function

		<DllImport("libpcd32.dll", EntryPoint:="ErrorMessage", CallingConvention:=CallingConvention.Cdecl)> Private Shared Overloads Function ErrorMessage(Handle As IntPtr, Message As StringBuilder) As PCDResult
		End Function

		<DllImport("libpcd32.dll", EntryPoint:="SetWhiteBalance", CallingConvention:=CallingConvention.Cdecl)> Private Shared Function SetWhiteBalance(Handle As IntPtr, Value As WhiteBalance) As PCDResult
		End Function

		<DllImport("libpcd32.dll", EntryPoint:="SetMonochrom", CallingConvention:=CallingConvention.Cdecl)> Private Shared Function SetMonochrom(Handle As IntPtr, <MarshalAs(UnmanagedType.Bool)> Value As Boolean) As PCDResult
		End Function

		<DllImport("libpcd32.dll", EntryPoint:="StringBufferLength", CallingConvention:=CallingConvention.Cdecl)> Private Shared Function StringBufferLength() As Integer
		End Function

		<DllImport("libpcd32.dll", EntryPoint:="PCDInfoBuffer", CallingConvention:=CallingConvention.Cdecl)> Private Shared Function PCDInfoBuffer(Handle As IntPtr, ByRef Info As PCDInfo, Page As UInt32, Buffer As IntPtr, BufferLength As Integer, IPEBuffer As IntPtr, IPELength As Integer) As PCDResult
		End Function

		<DllImport("libpcd32.dll", EntryPoint:="PCDInfoFile", CallingConvention:=CallingConvention.Cdecl)> Private Shared Function PCDInfoFile(Handle As IntPtr, <MarshalAs(UnmanagedType.LPWStr)> File As String, <MarshalAs(UnmanagedType.LPWStr)> IPEFile As String, Page As UInt32, <MarshalAs(UnmanagedType.Struct)> ByRef Info As PCDInfo) As PCDResult
		End Function

		<DllImport("libpcd32.dll", EntryPoint:="Test", CallingConvention:=CallingConvention.Cdecl)> Private Shared Function Test(Handle As IntPtr) As Integer
		End Function

		<DllImport("libpcd32.dll", EntryPoint:="MetaDataCount", CallingConvention:=CallingConvention.Cdecl)> Private Shared Function MetaDataCount() As UInt32
		End Function

		<DllImport("libpcd32.dll", EntryPoint:="MetaData", CallingConvention:=CallingConvention.Cdecl)> Private Shared Function MetaData(Handle As IntPtr, Index As Integer, Description As StringBuilder, Value As StringBuilder) As PCDResult
		End Function

		<DllImport("libpcd32.dll", EntryPoint:="RenderBitmap", CallingConvention:=CallingConvention.Cdecl)> Private Shared Function RenderBitmap(Handle As IntPtr, Red As IntPtr, Green As IntPtr, Blue As IntPtr, Alpha As IntPtr) As PCDResult
		End Function

		<DllImport("libpcd32.dll", EntryPoint:="RenderBitmap16", CallingConvention:=CallingConvention.Cdecl)> Private Shared Function RenderBitmap16(Handle As IntPtr, Red As IntPtr, Green As IntPtr, Blue As IntPtr, Alpha As IntPtr) As PCDResult
		End Function

		Public Sub New()
			_Handle = PCDHandle()
			If _Handle = IntPtr.Zero Then
				Throw New ApplicationException("")
			End If
			_DLLStringLen = StringBufferLength()
		End Sub

		Public Overrides Function ErrorMessage() As String
			If _Handle = IntPtr.Zero Then
				Return ""
			End If
			Dim Msg As New StringBuilder(_DLLStringLen * 3)
			Dim r As PCDResult = ErrorMessage(_Handle, Msg)
			If r = PCDResult.OK Then Return Msg.ToString
			Return ""
		End Function

		Protected Overrides Sub FreePCDHandle()
			If _Handle = IntPtr.Zero Then Exit Sub
			FreeHandle(_Handle)
			_Handle = IntPtr.Zero
		End Sub

		Public Overrides WriteOnly Property Monochrom As Boolean
			Set(value As Boolean)
				If _Handle = IntPtr.Zero Then Exit Property
				SetMonochrom(_Handle, value)
			End Set
		End Property

		''' <summary>
		''' Same as the 64-bit file overload, except that a file name of Nothing yields
		''' NullPointerString.
		''' </summary>
		Public Overrides Function Info(ByRef PictureInfo As PCDInfo, Page As UInt32, File As String, IPEFile As String) As PCDResult
			If _Handle = IntPtr.Zero Then
				Return PCDResult.Decoder_NotInitialized
			End If
			Try
				If Page > 4 Then
					If IPEFile Is Nothing Then
						Page = 4UI
					End If
				End If
				If File Is Nothing Then
					Return PCDResult.NullPointerString
				End If
				If IPEFile Is Nothing Then
					IPEFile = ""
				End If
				Return PCDInfoFile(_Handle, File, IPEFile, Page, PictureInfo)
			Finally
				_PCDInfo = PictureInfo
			End Try
		End Function

		''' <summary>
		''' There is no Catch here: exceptions from the native call reach PCD.Info and, during
		''' construction, leave _Init False.
		''' </summary>
		Public Overrides Function Info(ByRef PictureInfo As PCDInfo, Page As UInt32, Buffer As IntPtr, BufferLength As Integer, IPEBuffer As IntPtr, IPELength As Integer) As PCDResult
			If _Handle = IntPtr.Zero Then
				Return PCDResult.Decoder_NotInitialized
			End If
			Try
				Return PCDInfoBuffer(_Handle, PictureInfo, Page, Buffer, BufferLength, IPEBuffer, IPELength)
			Finally
				_PCDInfo = PictureInfo
			End Try
		End Function

		Protected Overrides Function StringBufferLen() As Integer
			Return _DLLStringLen
		End Function

		Public Overrides WriteOnly Property WhiteBalance As WhiteBalance
			Set(value As WhiteBalance)
				If _Handle = IntPtr.Zero Then Exit Property
				SetWhiteBalance(_Handle, value)
			End Set
		End Property

		Public Overrides Function Meta(Index As Integer, ByRef Description As String, ByRef Value As String) As PCDResult
			If _Handle = IntPtr.Zero Then Return PCDResult.Decoder_NotInitialized
			Dim d As New StringBuilder(_DLLStringLen * 2)
			Dim v As New StringBuilder(_DLLStringLen * 2)
			Dim r As PCDResult = MetaData(_Handle, Index, d, v)
			Description = d.ToString
			Value = v.ToString
			Return PCDResult.OK
		End Function

		Public Overrides Function MetaCount() As Integer
			Return CInt(MetaDataCount)
		End Function

		''' <summary>
		''' Same rendering steps and channel offsets as the 64-bit Bitmap, against the 32-bit
		''' library.
		''' </summary>
		Public Overrides Function Bitmap() As Bitmap
			If _PCDInfo.Width = CType(Nothing, UInteger) OrElse _PCDInfo.Height = CType(Nothing, UInteger) Then Return Nothing
			If _Handle = IntPtr.Zero Then Return Nothing
			Dim res As New Bitmap(CInt(_PCDInfo.Width), CInt(_PCDInfo.Height), System.Drawing.Imaging.PixelFormat.Format24bppRgb)
			res.SetResolution(256.0F, 256.0F)
			Dim t(CInt(_PCDInfo.Width * _PCDInfo.Height * 3)) As Byte
			Dim bmd As System.Drawing.Imaging.BitmapData = Nothing
			Dim h As GCHandle
			Try
				h = GCHandle.Alloc(t, GCHandleType.Pinned)
				Dim pt As IntPtr = Marshal.UnsafeAddrOfPinnedArrayElement(t, 0)
				bmd = res.LockBits(New Rectangle(Point.Empty, res.Size), System.Drawing.Imaging.ImageLockMode.ReadWrite, res.PixelFormat)
				RenderBitmap(_Handle, IntPtr.Add(pt, 2), IntPtr.Add(pt, 1), IntPtr.Add(pt, 0), IntPtr.Zero)
				Dim l As Integer = Math.Abs(bmd.Stride)
				Dim j As Integer = 0
				Dim p As IntPtr = bmd.Scan0
				For i As Integer = 0 To CInt(_PCDInfo.Height - 1I)
					Marshal.Copy(t, j, p, l)
					j += l
					p += bmd.Stride
				Next
			Finally
				If h.IsAllocated Then h.Free()
				If bmd IsNot Nothing Then res.UnlockBits(bmd)
				t = Nothing
			End Try
			Return res
		End Function

		''' <summary>
		''' Same 16-bit layout as the 64-bit version: RGB order, 6 bytes per pixel, stride Width *
		''' 6.
		''' </summary>
		Public Overrides Function BitmapSourceBPP16() As BitmapSource
			If _PCDInfo.Width = CType(Nothing, UInteger) OrElse _PCDInfo.Height = CType(Nothing, UInteger) Then Return Nothing
			If _Handle = IntPtr.Zero Then Return Nothing
			Dim t(CInt(_PCDInfo.Width * _PCDInfo.Height * 6)) As Byte
			Dim bmd As System.Drawing.Imaging.BitmapData = Nothing
			Dim h As GCHandle
			Try
				h = GCHandle.Alloc(t, GCHandleType.Pinned)
				Dim pt As IntPtr = Marshal.UnsafeAddrOfPinnedArrayElement(t, 0)
				RenderBitmap16(_Handle, IntPtr.Add(pt, 0), IntPtr.Add(pt, 2), IntPtr.Add(pt, 4), IntPtr.Zero)
			Finally
				If h.IsAllocated Then h.Free()
			End Try
			Dim res As BitmapSource = BitmapSource.Create(CInt(_PCDInfo.Width), CInt(_PCDInfo.Height), 256.0R, 256.0R, System.Windows.Media.PixelFormats.Rgb48, Nothing, t, CInt(_PCDInfo.Width * 6))
			t = Nothing
			Return res
		End Function

		Public Overrides Function DLLRenderBitmap(Red As IntPtr, Green As IntPtr, Blue As IntPtr, Alpha As IntPtr) As PCDResult
			If _Handle = IntPtr.Zero Then Return PCDResult.Decoder_NotInitialized
			Return RenderBitmap(_Handle, Red, Green, Blue, Alpha)
		End Function

		Public Overrides Function DLLRenderBitmap16(Red As IntPtr, Green As IntPtr, Blue As IntPtr, Alpha As IntPtr) As PCDResult
			If _Handle = IntPtr.Zero Then Return PCDResult.Decoder_NotInitialized
			Return RenderBitmap16(_Handle, Red, Green, Blue, Alpha)
		End Function
	End Class

#End Region

	''' <summary>
	''' Each PCD owns one decoder and so one native handle, which Dispose releases.
	''' </summary>
	Protected _PCDLIB As PCDDecoder
	''' <summary>
	''' _Buffer and _IPEBuffer hold the whole input and IPE data when _IsBuffer is True; _File and
	''' _IPEFile are used otherwise.
	''' </summary>
	Protected _Buffer() As Byte
	Protected _IPEBuffer() As Byte
	Protected _File As String
	Protected _IPEFile As String
	Protected _IsBuffer As Boolean
	''' <summary>
	''' Set by the constructors only after Info for the largest resolution has succeeded.
	''' </summary>
	Protected _Init As Boolean = False
	''' <summary>
	''' Info of the largest resolution, taken at construction. Later Info calls do not update this
	''' field, only the decoder's own copy.
	''' </summary>
	Protected _PCDInfo As PCDInfo
	''' <summary>
	''' Source colour temperature in kelvin, handed to CMS.AdjustBitmap; LightSource sets it to 5000
	''' for D65.
	''' </summary>
	Protected _ColorTemperature As Integer = 5000
	Protected _UseEXIF3UTFTagTypes As Boolean = False

#End Region

#Region "Construction"

	''' <summary>
	''' Reads the whole stream into _Buffer from position 0 and probes Info for the largest
	''' resolution. A Nothing stream gives an empty buffer. A stream that can't seek is first copied
	''' into a MemoryStream so its length is known.
	''' </summary>
	Public Sub New(CompleteStream As Stream, Optional IPEStream As Stream = Nothing)
		' An IntPtr size of 8 means a 64-bit process, which can load only the 64-bit library; the
		' 32-bit binding is used otherwise.
		If Marshal.SizeOf(GetType(IntPtr)) = 8 Then
			_PCDLIB = New PCDDecoder64
		Else
			_PCDLIB = New PCDDecoder32
		End If
		If CompleteStream Is Nothing Then
			ReDim _Buffer(-1)
		Else
			If CompleteStream.CanRead AndAlso CompleteStream.CanSeek Then
				' VB array bounds are inclusive, so ReDim to Length - 1 gives exactly Length
				' elements; a 1000-byte stream yields indices 0 to 999.
				ReDim _Buffer(CInt(CompleteStream.Length - 1L))
				CompleteStream.Position = 0
				CompleteStream.Read(_Buffer, 0, _Buffer.Length)
			Else
				Using ms As New MemoryStream
					CompleteStream.CopyTo(ms)
					ms.Flush()
					ReDim _Buffer(CInt(ms.Length - 1L))
					ms.Position = 0
					ms.Read(_Buffer, 0, _Buffer.Length)
				End Using
			End If
		End If
		' Without an IPE stream, _IPEBuffer stays Nothing; Info then passes IntPtr.Zero with
		' length 0, and Pages counts 5.
		If IPEStream Is Nothing Then
			_IPEBuffer = Nothing
		Else
			If IPEStream.CanRead AndAlso IPEStream.CanSeek Then
				ReDim _IPEBuffer(CInt(IPEStream.Length - 1L))
				IPEStream.Position = 0
				IPEStream.Read(_IPEBuffer, 0, _IPEBuffer.Length)
			Else
				Using ms As New MemoryStream
					IPEStream.CopyTo(ms)
					ms.Flush()
					ReDim _IPEBuffer(CInt(ms.Length - 1L))
					ms.Position = 0
					ms.Read(_IPEBuffer, 0, _IPEBuffer.Length)
				End Using
			End If
		End If
		_IsBuffer = True
		' A failed probe is caught and only clears _Init, so the object still constructs; Init and
		' HasExif report the failure.
		Try
			_PCDInfo = Info(PCDResolutions.Kodak64Base)
			_Init = True
		Catch
			_Init = False
		End Try
	End Sub

	''' <summary>
	''' Keeps the caller's arrays by reference, so changing them afterwards changes what later Info
	''' calls decode.
	''' </summary>
	Public Sub New(CompleteBuffer() As Byte, Optional IPEBuffer() As Byte = Nothing)
		If Marshal.SizeOf(GetType(IntPtr)) = 8 Then
			_PCDLIB = New PCDDecoder64
		Else
			_PCDLIB = New PCDDecoder32
		End If
		_Buffer = CompleteBuffer
		_IPEBuffer = IPEBuffer
		_IsBuffer = True
		Try
			_PCDInfo = Info(PCDResolutions.Kodak64Base)
			_Init = True
		Catch
			_Init = False
		End Try
	End Sub

	''' <summary>
	''' When no IPE file is named, SearchIPEFile looks for one beside the image. If the search
	''' returns Nothing, file mode runs without IPE data.
	''' </summary>
	Public Sub New(File As String, Optional IPEFile As String = Nothing)
		_File = File
		_IPEFile = IPEFile
		If String.IsNullOrEmpty(IPEFile) Then
			_IPEFile = SearchIPEFile(File)
		End If
		If Marshal.SizeOf(GetType(IntPtr)) = 8 Then
			_PCDLIB = New PCDDecoder64
		Else
			_PCDLIB = New PCDDecoder32
		End If
		_IsBuffer = False
		Try
			_PCDInfo = Info(PCDResolutions.Kodak64Base)
			_Init = True
		Catch ex As Exception
			_Init = False
		End Try
	End Sub

	''' <summary>Searches for the PCD IPE data file.</summary>
	''' <param name="FileName">The PCD file name.</param>
	''' <returns></returns>
	Public Shared Function SearchIPEFile(FileName As String) As String

		' Checks three places in order and stops at the first directory that exists: a
		' Photo_CD\<name> folder under the parent of the image's folder, then a <name> folder
		' beside the image, then a <name>-ipe.bin file beside it. For
		' C:\scans\disc\images\pic1.pcd it tries C:\scans\disc\Photo_CD\pic1\ImageIPE.bin,
		' C:\scans\disc\images\pic1\ImageIPE.bin, then C:\scans\disc\images\pic1-ipe.bin. If a
		' checked folder exists without ImageIPE.bin, the later candidates are not tried.
		If String.IsNullOrEmpty(FileName) Then Return Nothing
		Dim p As String = System.IO.Path.GetDirectoryName(FileName)
		Dim n As String = System.IO.Path.GetFileNameWithoutExtension(FileName)
		Dim d As String
		If Directory.Exists(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(p), "Photo_CD", n, "")) Then
			d = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(p), "Photo_CD", n, "")
			If System.IO.File.Exists(System.IO.Path.Combine(d, "ImageIPE.bin")) Then
				Return System.IO.Path.Combine(d, "ImageIPE.bin")
			End If
		ElseIf Directory.Exists(System.IO.Path.Combine(p, n)) Then
			d = System.IO.Path.Combine(p, n)
			If System.IO.File.Exists(System.IO.Path.Combine(d, "ImageIPE.bin")) Then
				Return System.IO.Path.Combine(d, "ImageIPE.bin")
			End If
		ElseIf System.IO.File.Exists(System.IO.Path.Combine(p, n & "-ipe.bin")) Then
			Return System.IO.Path.Combine(p, n & "-ipe.bin")
		End If
		Return Nothing

	End Function

	''' <summary>
	''' The getter returns D65 in every branch. The setter forwards the value to the native decoder
	''' and, for D65 (and so also D50), records 5000 K as the source temperature; it does nothing
	''' once the decoder is gone.
	''' </summary>
	Public Property LightSource() As WhiteBalance
		Get
			Select Case _ColorTemperature
				Case 5000, 6500
					Return WhiteBalance.D65
				Case Else
					Return WhiteBalance.D65
			End Select
		End Get
		Set(value As WhiteBalance)
			If _PCDLIB IsNot Nothing Then
				_PCDLIB.WhiteBalance = value
				Select Case value
					Case WhiteBalance.D65
						_ColorTemperature = 5000
					Case Else
				End Select
			End If
		End Set
	End Property

	''' <summary>
	''' Asks the decoder for one resolution and returns its PCDInfo. A negative page becomes the
	''' largest resolution, and an all-zero PCDInfo comes back when the decoder is Nothing. On
	''' failure it logs the library's message and throws an ApplicationException named after the
	''' result, for example "Decoder_Error". Each call also replaces the decoder's stored size,
	''' which decides the size of the decoder's next render.
	''' </summary>
	Public Function Info(Page As PCDResolutions) As PCDInfo
		Dim r As PCDInfo = Nothing
		If _PCDLIB Is Nothing Then Return r
		If Page < PCDResolutions.KodakBase16 Then Page = PCDResolutions.Kodak64Base
		Dim res As PCDResult
		If _IsBuffer Then
			Dim H, IH As GCHandle
			Dim p, pe As IntPtr
			Dim l As Integer = 0
			Try
				' The arrays are pinned only for the duration of the native call; pe stays
				' IntPtr.Zero and l stays 0 when there is no IPE buffer.
				H = GCHandle.Alloc(_Buffer, GCHandleType.Pinned)
				p = Marshal.UnsafeAddrOfPinnedArrayElement(_Buffer, 0)
				If _IPEBuffer IsNot Nothing Then
					IH = GCHandle.Alloc(_IPEBuffer, GCHandleType.Pinned)
					pe = Marshal.UnsafeAddrOfPinnedArrayElement(_IPEBuffer, 0)
					l = _IPEBuffer.Length
				End If
				res = _PCDLIB.Info(r, CUInt(Page), p, _Buffer.Length, pe, l)
			Finally
				If H.IsAllocated Then H.Free()
				If IH.IsAllocated Then IH.Free()
			End Try
		Else
			res = _PCDLIB.Info(r, CUInt(Page), _File, _IPEFile)
		End If
		If res = PCDResult.OK Then Return r
		Picture.ProtokollAppendText("" & _PCDLIB.ErrorMessage)
		Throw New ApplicationException(res.ToString)
	End Function

	Public Function ErrorMsg() As String
		' Returns the library's last error text, or Nothing once Dispose has released the decoder.
		If _PCDLIB IsNot Nothing Then Return _PCDLIB.ErrorMessage
		Return Nothing
	End Function

#End Region

#Region "IExifMetaProvider Support for EXIF data"

	''' <summary>
	''' Returns additional meta data of the PCD.
	''' </summary>
	''' <param name="Pos"></param>
	''' <param name="Description"></param>
	''' <param name="Value"></param>
	''' <returns></returns>
	Public Function MetaData(Pos As MetaDataPosition, ByRef Description As String, ByRef Value As String) As PCDResult
		' Returns Decoder_InitializationFailed once Dispose has released the decoder.
		If _PCDLIB IsNot Nothing Then Return _PCDLIB.Meta(CInt(Pos), Description, Value)
		Return PCDResult.Decoder_InitializationFailed
	End Function

	''' <summary>
	''' Converts additional meta data of the PCD.
	''' </summary>
	''' <param name="Pos"></param>
	''' <returns></returns>
	Public Function MetaData(Pos As MetaDataPosition) As String
		' Gives Nothing when the decoder is gone; otherwise the decoder's Meta reports OK whenever
		' its handle exists, so the library's text is returned.
		If _PCDLIB IsNot Nothing Then
			Dim Description As String = ""
			Dim v As String = ""
			Dim er As PCDResult = _PCDLIB.Meta(CInt(Pos), Description, v)
			If er = PCDResult.OK Then Return v
		End If
		Return Nothing
	End Function

	Public Function MetaDataCount() As Integer
		' A Static local in an instance method is kept per instance, so the native count is
		' fetched once per PCD and cached while it is positive; a zero result is queried again on
		' the next call.
		Static c As Integer
		If c <= 0 Then c = _PCDLIB.MetaCount()
		Return c
	End Function

#End Region

#Region "IBitmapSource Support"

	''' <summary>
	''' Returns the converted Photo-CD as Bitmap.
	''' </summary>
	''' <returns></returns>
	Public Function Bitmap() As Bitmap
		' Renders at the size from the decoder's last Info call, which is the largest resolution
		' unless Info was called for another page since.
		If _PCDLIB IsNot Nothing Then Return _PCDLIB.Bitmap
		Return Nothing
	End Function

	''' <summary>
	''' Returns the converted Photo-CD as Bitmap with the applied gamma correction.
	''' </summary>
	''' <returns></returns>
	''' <param name="Gamma">To create a sRGB with a IT8 target this factor is needed (e.g. 2.2).</param>
	Public Function Bitmap(Gamma As Single) As Bitmap
		' Draws the decoded bitmap onto a copy through ImageAttributes.SetGamma(1 / Gamma); Gamma
		' 2.2 gives a GDI+ gamma of about 0.4545. The decoder's bitmap is 24-bit, so the
		' SourceCopy branch is the one taken.
		If _PCDLIB Is Nothing Then Return Nothing
		Dim r As Bitmap = _PCDLIB.Bitmap
		Dim bmpADJ As New Bitmap(r.Width, r.Height, r.PixelFormat)
		bmpADJ.SetResolution(r.HorizontalResolution, r.VerticalResolution)
		Using g As Graphics = Graphics.FromImage(bmpADJ)
			If Image.IsAlphaPixelFormat(bmpADJ.PixelFormat) Then
				g.CompositingMode = CompositingMode.SourceOver
				g.Clear(Color.Transparent)
			Else
				g.CompositingMode = CompositingMode.SourceCopy
			End If
			g.CompositingQuality = CompositingQuality.HighQuality
			g.PixelOffsetMode = PixelOffsetMode.HighQuality
			Dim bmpAttr As New ImageAttributes
			bmpAttr.SetGamma(1.0F / Gamma)
			g.DrawImage(r, New Rectangle(Point.Empty, r.Size), 0, 0, r.Width, r.Height, GraphicsUnit.Pixel, bmpAttr)
		End Using
		' The intermediate bitmap is disposed here, and only the adjusted copy is returned.
		r.Dispose()
		Return bmpADJ
	End Function

	''' <summary>
	''' Returns the converted Photo-CD as Bitmap with the applied ColorTemperature for use with sRGB.
	''' </summary>
	''' <returns></returns>
	''' <param name="Gain">(Default) 1 - For images with poor contrast this value has to be increased, until the blacks or whites are clipped (Maximum Value is 1.5).</param>
	''' <param name="Gamma">(Default) 1.2 - To create a sRGB with a IT8 target this factor is needed (e.g. 2.2).</param>
	''' <param name="MinC">The black level.</param>
	''' <param name="MaxC">The white level.</param>
	''' <param name="ColorTemperature">The color temperature values in K.</param>
	''' <returns></returns>
	Public Function Bitmap(Gain As Double, Optional Gamma As Double = 1.2, Optional MinC As Double = 0.0R, Optional MaxC As Double = 4.0R, Optional ColorTemperature As Integer = 5000) As Bitmap
		If _PCDLIB Is Nothing Then Return Nothing
		Dim res As Bitmap = _PCDLIB.Bitmap
		' Converts from the source temperature in _ColorTemperature to the requested
		' ColorTemperature; with the defaults both are 5000 K.
		CMS.AdjustBitmap(res, Gain, Gamma, MinC, MaxC, _ColorTemperature, ColorTemperature)
		Return res
	End Function

	''' <summary>
	''' Returns the converted Photo-CD as BitmapSource with 16 bits per channel depth.
	''' </summary>
	''' <returns></returns>
	Public Function BitmapRAW() As BitmapSource
		' Sized from the decoder's last Info call, like Bitmap.
		If _PCDLIB IsNot Nothing Then Return _PCDLIB.BitmapSourceBPP16
		Return Nothing
	End Function

	''' <summary>
	''' Returns the converted Photo-CD as CMSBitmap with 8 or 16 bits per channel depth.
	''' </summary>
	''' <returns>Returns Nothing, if the CMS or image isn't supported.</returns>
	''' <param name="BitsPerPixel">The pixel depth for reading (24 = 8bpc, 32 = 8bpc with alpha or 48 = 16bpc).</param>
	Public Function BitmapData(BitsPerPixel As Integer) As CMS.CMSBitmapData
		' Sizes the buffer from the construction-time _PCDInfo, not from the decoder's last Info
		' call; -1 is passed through as the stride argument of CMSBitmapData. Any other
		' BitsPerPixel returns Nothing, and the render result r is not checked.
		Select Case BitsPerPixel
			Case 24
				Dim bmd As New CMS.CMSBitmapData(CInt(_PCDInfo.Width), CInt(_PCDInfo.Height), -1, CMS.CMSEnum.LCMSPixelFormat.BGR_8)
				Dim h As GCHandle
				Dim pt As IntPtr
				Dim r As PCDResult
				Try
					h = bmd.Lock
					pt = bmd.Scan0
					' BGR_8 puts blue at byte 0, green at 1 and red at 2, so the red pointer is
					' Scan0 + 2.
					r = _PCDLIB.DLLRenderBitmap(IntPtr.Add(pt, 2), IntPtr.Add(pt, 1), IntPtr.Add(pt, 0), IntPtr.Zero)
				Finally
					' Unlock runs even when rendering throws.
					bmd.Unlock(h)
				End Try
				Return bmd
			Case 32
				Dim bmd As New CMS.CMSBitmapData(CInt(_PCDInfo.Width), CInt(_PCDInfo.Height), -1, CMS.CMSEnum.LCMSPixelFormat.BGRA_8)
				Dim h As GCHandle
				Dim pt As IntPtr
				Dim r As PCDResult
				Try
					h = bmd.Lock
					pt = bmd.Scan0
					' BGRA_8 adds alpha at offset 3, and the library is asked to fill that channel
					' too.
					r = _PCDLIB.DLLRenderBitmap(IntPtr.Add(pt, 2), IntPtr.Add(pt, 1), IntPtr.Add(pt, 0), IntPtr.Add(pt, 3))
				Finally
					bmd.Unlock(h)
				End Try
				Return bmd
			Case 48
				Dim bmd As New CMS.CMSBitmapData(CInt(_PCDInfo.Width), CInt(_PCDInfo.Height), -1, CMS.CMSEnum.LCMSPixelFormat.BGR_16)
				Dim h As GCHandle
				Dim pt As IntPtr
				Dim r As PCDResult
				Try
					h = bmd.Lock
					pt = bmd.Scan0
					' Offsets 4, 2 and 0 place the channels two bytes apart for the BGR_16 layout.
					r = _PCDLIB.DLLRenderBitmap(IntPtr.Add(pt, 4), IntPtr.Add(pt, 2), IntPtr.Add(pt, 0), IntPtr.Zero)
				Finally
					bmd.Unlock(h)
				End Try
				Return bmd
		End Select
		Return Nothing
	End Function

#End Region

#Region "Standard Methods"

	''' <summary>
	''' Adds Seconds to the Unix epoch; for example, 86400 moves it by exactly one day. A value
	''' above Int32.MaxValue makes CInt throw, and the empty Catch then returns the unchanged epoch.
	''' With local True, ToLocalTime treats the unspecified-kind result as UTC.
	''' </summary>
	Public Shared Function DecodeTime(ByVal Seconds As UInt32, Optional local As Boolean = True) As DateTime
		Dim r As New DateTime(1970, 1, 1)
		Try
			r = r.AddSeconds(CInt(Seconds))
			If local Then
				r = r.ToLocalTime
			End If
		Catch
		End Try
		Return r
	End Function

#End Region

#Region " IDisposable Support "

	' To detect redundant calls
	Private disposedValue As Boolean

	''' <summary>
	''' Releases the native handle whether or not disposing is True; only the managed references are
	''' skipped on the finalizer path. It runs once, because disposedValue is set at the end.
	''' </summary>
	Protected Overridable Sub Dispose(disposing As Boolean)
		If Not Me.disposedValue Then
			If disposing Then
				' Dropping these references lets the GC reclaim the input data even while the PCD
				' object stays referenced.
				_Buffer = Nothing
				_File = Nothing
				_IPEFile = Nothing
			End If
			If _PCDLIB IsNot Nothing Then
				_PCDLIB.Dispose()
				_PCDLIB = Nothing
			End If
		End If
		Me.disposedValue = True
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub

#End Region

#Region "Picture Class"

	''' <summary>
	''' Returns always the PixelFormat depth of the PCD. Paramter Page  will be ignored.
	''' </summary>
	''' <param name="Page"></param>
	''' <returns></returns>
	Public Function BitsPerPixel(Page As Integer) As Integer Implements MetaPicture.BitsPerPixel
		' Fixed at 24 for any Page, matching the 24-bit Bitmap output, although BitmapRAW and
		' BitmapData(48) also offer 16 bits per channel.
		Return 24
	End Function

	Public Property Comment(Page As CommentType) As String
		Get
			' Comments are not supported: the getter returns Nothing and assignments are dropped.
			Return Nothing
		End Get
		Set(value As String)

		End Set
	End Property

	''' <summary>
	''' Returns 256 dpi for every PCD file.
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Property DPI() As DPI Implements MetaPicture.DPI
		Get
			' 256 dpi, the same value the decoder bitmaps get from SetResolution; the setter
			' ignores its value.
			Return New DPI(256I, DPIUnit.DPI)
		End Get
		Set(value As DPI)

		End Set
	End Property

	Public Function HasExif() As Boolean Implements MetaPicture.HasExif
		' Tied to _Init because ExifObject builds its EXIF from decoder metadata rather than from
		' stored EXIF data.
		If _Init Then Return True
		Return False
	End Function

	''' <summary>
	''' Returns the Information as a Tiff object.
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function ExifObject() As Tiff
		' Builds a fresh Tiff on each call. IFD 0 gets make, model and software, where Software
		' joins the firmware revision and the authoring release with a space. The Exif IFD gets
		' the digitised time in local time, plus owner, serial number and this application's name
		' and version.
		If Not _Init Then Return Nothing
		Dim r As New Tiff
		r.ExifCreate()
		With r.Page(0)
			.TagAdd(ExifTag.Make, Me.MetaData(MetaDataPosition.ScannerVendorIdentity), 0)
			.TagAdd(ExifTag.Model, Me.MetaData(MetaDataPosition.ScannerProductIdentity), 0)
			.TagAdd(ExifTag.Software, "" & Me.MetaData(MetaDataPosition.ScannerFirmwareRevision) & " " & Me.MetaData(MetaDataPosition.AuthoringSoftwareRelease), 0)
		End With
		With r.GetIFDByDef(IFDPos.ExifIFD)
			.TagAdd(ExifTag.DateTimeDigitized, Picture.ConvertDateToExifDateTime(DecodeTime(_PCDInfo.DigitizedTime, True)), 0)
			.TagAdd(ExifTag.CameraOwnerName, Me.MetaData(MetaDataPosition.PhotoFinisherName), 0)
			.TagAdd(ExifTag.CameraSerialNumber, Me.MetaData(MetaDataPosition.ScannerSerialNumber), 0)
			.TagAdd(ExifTag.ImageEditingSoftware, My.Application.Info.AssemblyName & " " & My.Application.Info.Version.ToString, 0)
			.TagAdd(ExifTag.MetadataEditingSoftware, My.Application.Info.AssemblyName & " " & My.Application.Info.Version.ToString, 0)
			.TagAdd(ExifTag.ImageEditingSoftware, My.Application.Info.AssemblyName & " " & My.Application.Info.Version.ToString, 0)
		End With
		' Copies the current setting, so changing UseEXIF3UTFTagTypes affects only Tiff objects
		' built afterwards.
		r.UseEXIF3UTFTagTypes = _UseEXIF3UTFTagTypes
		Return r
	End Function

	Public Function HasICC() As Boolean
		' Reports no embedded profile; ICCData is a separate auto-property.
		Return False
	End Function

	Public Function HasIPTC() As Boolean Implements MetaPicture.HasIPTC
		Return False
	End Function

	Public Function HasXMP() As Boolean Implements MetaPicture.HasXMP
		Return False
	End Function

	Public Function Height() As Integer Implements MetaPicture.Height
		' Reads the construction-time size. A zero width triggers Info again, which throws on
		' failure. Return Nothing in an Integer function yields 0 when the object is not
		' initialised.
		If _Init Then
			If _PCDInfo.Width = CType(Nothing, UInteger) Then Info(PCDResolutions.Kodak64Base)
			Return CInt(_PCDInfo.Height)
		End If
		Return Nothing
	End Function

	''' <summary>
	''' Used to save ICC profile manually.
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Property ICCData() As Binary

	Public Function Init() As Boolean Implements MetaPicture.Init
		Return _Init
	End Function

	Public Property IPTCData() As Binary Implements MetaPicture.IPTCData
		Get
			' IPTC is not supported: the getter returns Nothing and assignments are dropped.
			Return Nothing
		End Get
		Set(value As Binary)

		End Set
	End Property

	Public Property Orientation() As TiffOrientation
		Get
			Return TiffOrientation.top_left
		End Get
		Set(value As TiffOrientation)

		End Set
	End Property

	''' <summary>
	''' Raw orientation value from the native info; Orientation, by contrast, always reports
	''' top_left and ignores assignments.
	''' </summary>
	Public ReadOnly Property NativeOrientation As Integer
		Get
			Return CInt(_PCDInfo.Orientation)
		End Get
	End Property

	Public Function Pages() As Integer
		' 6 resolutions with IPE data and 5 without, matching the page clamp in the decoders' file
		' Info; 0 when not initialised.
		If _Init Then
			Dim r As Integer = 6
			If _IsBuffer Then
				If _IPEBuffer Is Nothing Then
					r = 5
				End If
			ElseIf String.IsNullOrEmpty(_IPEFile) Then
				r = 5
			End If
			Return r
		End If
		Return Nothing
	End Function

	Public Function PreferredImageSupport() As SupportedFeatures Implements MetaPicture.PreferredImageSupport
		' GDI+ is preferred because Bitmap returns a System.Drawing.Bitmap.
		Return Global.RenraRia.Picture.SupportedFeatures.GDIPlus
	End Function

	''' <summary>
	''' Builds a text dump: the size; the orientation name (values 0 to 3 index OrientationNames,
	''' larger values print as numbers); the digitised time in UTC and in local time; each metadata
	''' entry labelled from _Resources; then the EXIF structure one level deeper. The final ToString
	''' drops the last two characters, the line break of the last AppendLine.
	''' </summary>
	Public Function [Structure](Optional Indentations As Integer = 0, Optional Format As String = vbTab, Optional DecimalSeperator As Char = " "c) As String Implements MetaPicture.Structure
		Static OrientationNames() As String = {"", "", "", ""}
		If _PCDLIB Is Nothing Then Return ""
		Dim sb As New StringBuilder
		sb.AppendLine()
		' The returned PCDInfo is discarded. The call refreshes the decoder's stored size and
		' throws when the library fails, which aborts the dump.
		Info(PCDResolutions.Kodak64Base)
		sb.AppendLine(JPEG.Indent(Indentations, Format) & "" & DecimalSeperator & _PCDInfo.Width & "x" & _PCDInfo.Height)
		Dim OrientationName As String
		If _PCDInfo.Orientation < CUInt(OrientationNames.Length) Then
			OrientationName = OrientationNames(CInt(_PCDInfo.Orientation))
		Else
			OrientationName = _PCDInfo.Orientation.ToString
		End If
		sb.AppendLine(JPEG.Indent(Indentations, Format) & "" & DecimalSeperator & OrientationName)
		sb.AppendLine(JPEG.Indent(Indentations, Format) & "" & DecimalSeperator & DecodeTime(_PCDInfo.DigitizedTime, False).ToString)
		sb.AppendLine(JPEG.Indent(Indentations, Format) & "" & DecimalSeperator & DecodeTime(_PCDInfo.DigitizedTime, True).ToString)
		sb.AppendLine(JPEG.Indent(Indentations, Format) & "")
		Indentations += 1
		' Walks the native metadata positions from 0 to MetaDataCount - 1 and uses each position
		' also as the index into _Resources.
		For pos As MetaDataPosition = MetaDataPosition.SpecificationVersion To CType(MetaDataCount() - 1, MetaDataPosition)
			sb.AppendLine(JPEG.Indent(Indentations, Format) & _Resources(pos) & "" & DecimalSeperator & MetaData(pos))
		Next
		Indentations -= 1
		sb.AppendLine(JPEG.Indent(Indentations, Format) & "")
		Indentations += 1
		sb.AppendLine(ExifObject.Structure(Indentations, Format, DecimalSeperator))
		Indentations -= 1
		Return sb.ToString(0, sb.Length - 2)
	End Function

	''' <summary>
	''' Is also initialized to RGB color space.
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function SupportedFeatures() As SupportedFeatures Implements MetaPicture.SupportedFeatures
		' Flags combined with Or: GDI+ bitmaps, fixed DPI, EXIF and WPBitmapData.
		Return Global.RenraRia.Picture.SupportedFeatures.GDIPlus Or Global.RenraRia.Picture.SupportedFeatures.DPI Or Global.RenraRia.Picture.SupportedFeatures.Exif Or Global.RenraRia.Picture.SupportedFeatures.WPBitmapData
	End Function

	Public Property UseICCProfile() As Boolean

	Public Function Width() As Integer Implements MetaPicture.Width
		' Same pattern as Height: construction-time size, Info retried on a zero width, 0 when not
		' initialised.
		If _Init Then
			If _PCDInfo.Width = CType(Nothing, UInteger) Then Info(PCDResolutions.Kodak64Base)
			Return CInt(_PCDInfo.Width)
		End If
		Return Nothing
	End Function

	''' <summary>
	''' <para>Default value is False</para>
	''' <para>True = Creates the EXIF data with ASCII and UTF-8 tag types. Use for E-Card or some browser pictures. Tags get about 10% bigger, because of metadata information.</para>
	''' <para>False = Creates the EXIF data with ASCII tag types. This let cameras, viewer or editor work with reduced risk of broken data. This also use correctly the additional ThumbnailIFD.</para>
	''' </summary>
	''' <returns></returns>
	Public Property UseEXIF3UTFTagTypes() As Boolean
		Get
			Return _UseEXIF3UTFTagTypes
		End Get
		Set(value As Boolean)
			_UseEXIF3UTFTagTypes = value
		End Set
	End Property

#End Region

End Class

End Namespace
