''' <summary>
''' Works out where the settings live and opens them once. PropertyPath uses the application folder
''' on removable drives; on fixed, network, CD, RAM or unknown drives it prefers a non-empty
''' environment variable and otherwise falls back to a subfolder of ApplicationData. PropertyFile
''' caches the opened file in _INI. On the first call it follows shortcut files from link to target,
''' stopping when a target equals the starting path. It then opens the file, or creates it and
''' reopens it with errors swallowed, and reads AutoLoad, AutoSave (default False) and SaveInterval
''' (default 30) from one section. Later calls return the cache without rereading those keys.
''' </summary>
Module SettingsLocator
    Private _INI As INI.FileBase

    Public Function PropertyPath() As String
        Dim appPath As String = My.Application.Info.DirectoryPath
        Dim drive As System.IO.DriveInfo = My.Computer.FileSystem.GetDriveInfo(appPath)
        Select Case drive.DriveType
            Case System.IO.DriveType.Unknown, System.IO.DriveType.Fixed, System.IO.DriveType.Network, System.IO.DriveType.CDRom, System.IO.DriveType.Ram
                Dim envPath As String = Environ(StringDecoder.DecodeString(""))
                If Not String.IsNullOrEmpty(envPath) AndAlso envPath.Length > 0 Then
                    Return envPath
                End If
                Return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & System.IO.Path.DirectorySeparatorChar & StringDecoder.DecodeString("")
            Case System.IO.DriveType.Removable
                Return appPath
            Case Else
                Return StringDecoder.DecodeString("")
        End Select
    End Function

    Public Function PropertyFile() As INI.FileBase
        If _INI IsNot Nothing Then
            Return _INI
        End If

        If _INI Is Nothing Then
            Dim basePath As String = PropertyPath() & StringDecoder.DecodeString("")
            Dim iniPath As String = basePath & StringDecoder.DecodeString("*Ūɬͨ")
            Dim originalPath As String = iniPath
            Dim linkPath As String = basePath & StringDecoder.DecodeString("*ůɬͪ")

            'follow shortcuts to the settings file
            Do While System.IO.File.Exists(linkPath)
                Using link As New ShellLink(linkPath)
                    iniPath = link.Target
                    linkPath = System.IO.Path.ChangeExtension(iniPath, StringDecoder.DecodeString("*ůɬͪ"))
                    If iniPath.Equals(originalPath) Then
                        Exit Do
                    End If
                End Using
            Loop

            If System.IO.File.Exists(iniPath) Then
                _INI = New INI.FileBase(iniPath)
            Else
                Try
                    _INI = New INI.FileBase()
                    _INI.Create(iniPath)
                    _INI = Nothing
                    _INI = New INI.FileBase(iniPath)
                Catch ex As Exception
                End Try
            End If
        End If

        If _INI IsNot Nothing Then
            If Not _INI.SectionExists(StringDecoder.DecodeString("")) Then
                _INI.SectionAdd(StringDecoder.DecodeString(""), True)
            End If
            Dim section As INI.Section = _INI.Item(StringDecoder.DecodeString(""), True)
            _INI.AutoLoad = section.KeyExt(StringDecoder.DecodeString(""), False)
            _INI.AutoSave = section.KeyExt(StringDecoder.DecodeString(""), False)
            _INI.SaveInterval = section.KeyExt(StringDecoder.DecodeString(""), 30)
            section = Nothing
        End If
        Return _INI
    End Function
End Module
