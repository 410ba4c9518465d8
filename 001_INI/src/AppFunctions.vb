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

End Module
