Namespace RenraRia.File

    ''' <summary>
    ''' Meldet Laufwerke, die dazukommen oder verschwinden (z. B. eine Speicherkarte), an den Verzeichnisbaum.
    ''' Die Liste der bereiten Laufwerke wird im Takt eines Timers des Formulars verglichen.
    ''' </summary>
    Public Class DriveChangeWatcher
        Implements IDisposable

        Public Event DriveArrived(ByVal sender As Object, ByVal Drives() As String)
        Public Event DriveRemoved(ByVal sender As Object, ByVal Drives() As String)
        Public Event PortableDeviceArrived(ByVal sender As Object, ByVal Devices() As MTPDetect.MTPDeviceInfo)
        Public Event PortableDeviceRemoved(ByVal sender As Object, ByVal Devices() As MTPDetect.MTPDeviceInfo)

        Private WithEvents _Timer As System.Windows.Forms.Timer
        ''' <summary>
        ''' Root names of the drives that were ready at the last poll. Each tick compares against
        ''' this list.
        ''' </summary>
        Private _Drives As List(Of String)

        ''' <summary>
        ''' The first snapshot is taken before the timer starts. Drives already present when the
        ''' watcher is created are therefore never reported as arrived.
        ''' </summary>
        Public Sub New(ByVal Form As Form)
            _Drives = ReadyDrives()
            ' The poll runs every 2000 ms. A Windows Forms timer ticks on the UI thread, so the
            ' drive events are raised there as well.
            _Timer = New System.Windows.Forms.Timer With {.Interval = 2000}
            _Timer.Start()
        End Sub

        ''' <summary>
        ''' A drive whose IsReady check throws is skipped rather than ending the scan. An empty
        ''' drive slot, such as a card reader without a card, is not listed.
        ''' </summary>
        Private Shared Function ReadyDrives() As List(Of String)
            Dim Result As New List(Of String)
            For Each Drive As System.IO.DriveInfo In System.IO.DriveInfo.GetDrives()
                Try
                    If Drive.IsReady Then Result.Add(Drive.Name)
                Catch
                End Try
            Next
            Return Result
        End Function

        ''' <summary>
        ''' Both set differences are taken against the old snapshot. Example: old {C:\, E:\} and new
        ''' {C:\, F:\} give Arrived {F:\} and Removed {E:\}. The snapshot is replaced before the
        ''' events are raised, so each change is reported once, and an event fires only when its
        ''' array is non-empty.
        ''' </summary>
        Private Sub _Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _Timer.Tick
            Dim Now As List(Of String) = ReadyDrives()
            Dim Arrived As String() = Now.Except(_Drives).ToArray
            Dim Removed As String() = _Drives.Except(Now).ToArray
            _Drives = Now
            If Arrived.Length > 0 Then RaiseEvent DriveArrived(Me, Arrived)
            If Removed.Length > 0 Then RaiseEvent DriveRemoved(Me, Removed)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If _Timer IsNot Nothing Then
                _Timer.Stop()
                _Timer.Dispose()
                ' Clearing the field stops the Tick handler and makes a second Dispose call do
                ' nothing.
                _Timer = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Tragbare Geräte (MTP) mit ihrer Shell-Kennung
        ''' </summary>
        Public Class MTPDetect

            ''' <summary>
            ''' Plain data holder for one portable device: a display name and two shell identifiers,
            ''' with no behaviour of its own.
            ''' </summary>
            Public Class MTPDeviceInfo
                Public Name As String
                Public WDPShellID As String
                Public WDPShellRootID As String
            End Class

            ''' <summary>
            ''' Die angeschlossenen tragbaren Geräte; ohne die Geräte-Schnittstelle des Systems keine
            ''' </summary>
            Public Shared Function GetMTPDevices() As MTPDeviceInfo()
                Return New MTPDeviceInfo() {}
            End Function

        End Class

    End Class

End Namespace
