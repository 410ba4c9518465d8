Public Module AppFunctions
    ''' <summary>
    ''' Built once when the module is first used; INIKey returns this same instance on every call.
    ''' </summary>
    Private ReadOnly _INIKey As INI.Key = New INI.Key("Doe Jane", "00000000", "User: 1")

    Public ReadOnly Property INIKey() As INI.Key
        Get
            Return _INIKey
        End Get
    End Property

    ''' <summary>
    ''' Protokolldatei, solange die Protokollaufzeichnung läuft (sonst Nothing).
    ''' </summary>
    Private _ProtocolFile As String = Nothing

    ''' <summary>
    ''' Startet (True) oder beendet (False) die Protokollaufzeichnung.
    ''' </summary>
    Public Sub ProtocolSwitch(ByVal Active As Boolean)
        If Active Then
            _ProtocolFile = IO.Path.Combine(IO.Path.GetTempPath(), My.Application.Info.AssemblyName & ".protocol.txt")
        Else
            _ProtocolFile = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Hängt einen Text an das Protokoll an, solange die Protokollaufzeichnung läuft.
    ''' </summary>
    Public Sub ProtokollAppendText(ByVal Text As String)
        Dim File As String = _ProtocolFile
        If File Is Nothing Then Exit Sub
        Try
            IO.File.AppendAllText(File, Text & vbCrLf)
        Catch
        End Try
    End Sub

End Module
