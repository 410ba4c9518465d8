Namespace RenraRia.PortableDevices
    
    Public Class PortableDeviceCollection
        Inherits List(Of PortableDevice)

        Private ReadOnly _deviceManager As PortableDeviceApiLib.PortableDeviceManager

        Public Sub New()
            _deviceManager = New PortableDeviceApiLib.PortableDeviceManagerClass()
        End Sub

        Sub Refresh()
            ' The list is cleared first, so Refresh replaces the devices rather than adding to
            ' them.
            Me.Clear()
            Me._deviceManager.RefreshDeviceList()
            ' Determine how many WPD-enumerated devices are
            ' connected
            Dim count As UInteger = 1
            ' With a Nothing buffer, GetDevices only writes the number of devices into count. The
            ' starting value of 1 is overwritten.
            Me._deviceManager.GetDevices(Nothing, count)
            Select Case count
                Case Is > 0
                    ' Allocate an array to hold the PnPDeviceID strings that
                    ' WPD returns, then retrieve the device IDs and add a
                    ' new PortableDevice object to the returned
                    ' PortableDeviceCollection for each one
                    Dim pnpDeviceIds As String() = New String((count) - 1) {}
                    ' Passing the first element ByRef gives the interop the start of the array,
                    ' which it fills with up to count IDs.
                    Me._deviceManager.GetDevices(pnpDeviceIds(0), count)
                    For Each deviceId In pnpDeviceIds
                        ' A Nothing entry marks the end of the filled IDs when fewer came back
                        ' than were allocated.
                        If deviceId Is Nothing Then Exit For
                        Me.Add(New PortableDevice(deviceId))
                    Next
                Case Else
                    ' No devices were found
                    Exit Sub
            End Select
        End Sub
    End Class
    
End Namespace
