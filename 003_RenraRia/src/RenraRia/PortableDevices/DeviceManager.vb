' Entry point that asks the MTP detection helper for the currently connected MTP devices and holds
' the result.
Imports System.IO
Imports System.Runtime.InteropServices.ComTypes



Namespace RenraRia.PortableDevices
Public Class DeviceManager

    Public Shared Sub Main()
        Dim devices As File.DriveChangeWatcher.MTPDetect.MTPDeviceInfo()
        Dim p As New System.Text.StringBuilder

        devices = File.DriveChangeWatcher.MTPDetect.GetMTPDevices

    End Sub

End Class
End Namespace
