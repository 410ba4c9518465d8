' Stand-in: ShellFileInfo, the wrapper of the Windows shell's SHGetFileInfo (shell32), which no file of the
' first commit holds and which this machine lacks. It gives the file's display name (or, asked for the icon
' location, the file that holds the icon) and the icon associated with the file through System.Drawing.
' There is no system image list here: ShellIcon_Nr is 0 when an icon was found and -1 when none was.
' Only the members that the program's files call.

Namespace RenraRia.File

Public Class ShellFileInfo

    ''' <summary>Flags of SHGetFileInfo, under both names that the files use.</summary>
    <Flags()>
    Public Enum SHGetFileInfoConstants As Integer
        LargeIcon = &H0
        SmallIcon = &H1
        Icon = &H100
        DisplayName = &H200
        IconLocation = &H1000
        SHGFI_LARGEICON = LargeIcon
        SHGFI_SMALLICON = SmallIcon
        SHGFI_ICON = Icon
        SHGFI_DISPLAYNAME = DisplayName
    End Enum

    Private _DisplayName As String = String.Empty
    Private _ShellIcon As System.Drawing.Icon
    Private _ShellIcon_Nr As Integer = -1

    Public Sub New(ByVal path As String, ByVal flags As SHGetFileInfoConstants)
        If String.IsNullOrEmpty(path) Then Return
        If (flags And SHGetFileInfoConstants.IconLocation) <> 0 Then
            _DisplayName = path
        ElseIf (flags And SHGetFileInfoConstants.DisplayName) <> 0 Then
            Dim name As String = System.IO.Path.GetFileName(path.TrimEnd(System.IO.Path.DirectorySeparatorChar, System.IO.Path.AltDirectorySeparatorChar))
            _DisplayName = If(String.IsNullOrEmpty(name), path, name)
        End If
        If (flags And SHGetFileInfoConstants.Icon) <> 0 AndAlso System.IO.File.Exists(path) Then
            Try
                _ShellIcon = System.Drawing.Icon.ExtractAssociatedIcon(path)
            Catch
                _ShellIcon = Nothing
            End Try
            If _ShellIcon IsNot Nothing AndAlso (flags And SHGetFileInfoConstants.SmallIcon) <> 0 Then
                _ShellIcon = New System.Drawing.Icon(_ShellIcon, 16, 16)
            End If
            If _ShellIcon IsNot Nothing Then _ShellIcon_Nr = 0
        End If
    End Sub

    Public ReadOnly Property DisplayName As String
        Get
            Return _DisplayName
        End Get
    End Property

    Public ReadOnly Property ShellIcon As System.Drawing.Icon
        Get
            Return _ShellIcon
        End Get
    End Property

    Public ReadOnly Property ShellIcon_Nr As Integer
        Get
            Return _ShellIcon_Nr
        End Get
    End Property
End Class

End Namespace
