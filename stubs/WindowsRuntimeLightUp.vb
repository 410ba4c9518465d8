' Stand-in: Microsoft.WindowsRuntimeLightUp (the Windows helper that opens an offline file, e.g. a cloud
' placeholder, and fetches its content first) is not to be had here. RenraRia.File.IOFileInfo.OpenRead
' calls it for files whose Offline attribute is set; here such a file is simply opened for reading.

Namespace Microsoft.WindowsRuntimeLightUp
    Public NotInheritable Class SmartFileLightUp
        Public Shared Function OpenRead(ByVal path As String) As System.IO.Stream
            Return System.IO.File.OpenRead(path)
        End Function
    End Class
End Namespace
