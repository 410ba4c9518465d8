' Declares the interop pieces needed to ask a storage device whether it predicts its own failure,
' and names SMART attribute identifiers. A caller opens a device handle, creates a
' STORAGE_PREDICT_FAILURE instance and passes it with its marshalled size to DeviceIoControl. The
' call then fills PredictFailure and the vendor bytes. The Attributes enum only gives names to
' attribute ID bytes.
Imports System.IO, Microsoft.Win32.SafeHandles, System.Runtime.InteropServices

Namespace RenraRia
Public Class DriveFunctions


    ''' <summary>
    ''' Sequential layout keeps PredictFailure (4 bytes) ahead of the 512 vendor bytes, so the
    ''' marshalled size is 516, the value a caller passes as nOutBufferSize.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Class STORAGE_PREDICT_FAILURE
        Public PredictFailure As Integer       '  non-zero if failure predicted
        ''' <summary>
        ''' SizeConst must equal the array length: VendorSpecific(511) declares indices 0 to 511,
        ''' that is 512 bytes, and a mismatch changes how many bytes the marshaller copies.
        ''' </summary>
        <MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=512)>
        Public VendorSpecific(511) As Byte  '  Vendor specific data
    End Class

    ''' <summary>
    ''' The output parameter is typed to the class, so this import fits only requests whose result
    ''' has that layout; the class is a reference type marked Out, so the bytes written by the call
    ''' are copied back into the caller's instance. A nonzero return means success, and
    ''' lpBytesReturned receives the count written.
    ''' </summary>
    Friend Declare Auto Function DeviceIoControl Lib "kernel32.dll" (
    ByVal hDevice As IntPtr, ByVal dwIoControlCode As Integer,
    ByVal lpInBuffer As IntPtr, ByVal nInBufferSize As Integer,
    <Out> ByVal lpOutBuffer As STORAGE_PREDICT_FAILURE, ByVal nOutBufferSize As Integer,
    ByRef lpBytesReturned As Integer, ByVal lpOverlapped As IntPtr) As Integer

    ''' <summary>
    ''' Values are SMART attribute ID bytes, and 0 is named Invalid. An ID between the listed ranges
    ''' has no member, so casting it still works but shows as a bare number.
    ''' </summary>
    Public Enum Attributes As Integer
        SMART_ATTRIB_Invalid = 0
        SMART_ATTRIB_RAW_READ_ERROR_RATE = 1
        SMART_ATTRIB_THROUGHPUT_PERFORMANCE = 2
        SMART_ATTRIB_SPIN_UP_TIME = 3
        SMART_ATTRIB_START_STOP_COUNT = 4
        SMART_ATTRIB_REALLOCATION_SECTOR_COUNT = 5
        SMART_ATTRIB_Read_Channel_Margin = 6
        SMART_ATTRIB_SEEK_ERROR_RATE = 7
        SMART_ATTRIB_Seek_TimerPerformance = 8
        SMART_ATTRIB_POWER_ON_HOURS_COUNT = 9
        SMART_ATTRIB_SPIN_RETRY_COUNT = 10
        SMART_ATTRIB_RECALIBRATION_RETRIES = 11
        SMART_ATTRIB_DEVICE_POWER_CYCLE_COUNT = 12
        SMART_ATTRIB_SOFT_READ_ERROR_RATE = 13
        SMART_ATTRIB_AIRFLOW_TEMPERATURE = 190
        SMART_ATTRIB_G_Sense_Error_Rate = 191
        SMART_ATTRIB_Power_Off_Retract_Count = 192
        SMART_ATTRIB_LOAD_UNLOAD_CYCLE_COUNT = 193
        SMART_ATTRIB_HDA_TEMPERATURE = 194
        SMART_ATTRIB_Hardware_ECC_Recovered = 195
        SMART_ATTRIB_REALLOCATION_COUNT = 196
        SMART_ATTRIB_CURRENT_PENDING_SECTOR_COUNT = 197
        SMART_ATTRIB_UNCORRECTABLE_SECTOR_COUNT = 198
        SMART_ATTRIB_ULTRA_DMA_CRC_ERROR_COUNT = 199
        SMART_ATTRIB_WRITE_ERROR_RATE = 200
        SMART_ATTRIB_Soft_Read_Error_Count = 201
        SMART_ATTRIB_Data_Address_Mark_Errors = 202
        SMART_ATTRIB_Run_Out_Cancel = 203
        SMART_ATTRIB_Soft_ECC_Correction = 204
        SMART_ATTRIB_Thermal_Asperity_Rate = 205
        SMART_ATTRIB_Flying_Height = 206
        SMART_ATTRIB_Spin_High_Current = 207
        SMART_ATTRIB_Spin_Buzz = 208
        SMART_ATTRIB_Offline_Seek_Performance = 209
        SMART_ATTRIB_Disk_Shift = 220
        SMART_ATTRIB_G_SENSE_ERROR_Count = 221
        SMART_ATTRIB_Loaded_Hours = 222
        SMART_ATTRIB_Load_Unload_Retry_Count = 223
        SMART_ATTRIB_Load_Friction = 224
        SMART_ATTRIB_Load_Unload_Cycle_Count1 = 225
        SMART_ATTRIB_Load_In_Time = 226
        SMART_ATTRIB_Torque_Amplification_Count = 227
        SMART_ATTRIB_POWER_OFF_RETRACT_COUNT1 = 228
        SMART_ATTRIB_GMR_Head_Amplitude = 230
        SMART_ATTRIB_Drive_Temperature = 231
        SMART_ATTRIB_Head_Flying_Hours = 240
        SMART_ATTRIB_Read_Error_Retry_Rate = 250
    End Enum


End Class
End Namespace
