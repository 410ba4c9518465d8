' Keeps the application-wide skin choice in a module field, Vista by default, behind the SkinStyle
' property; setting Auto turns it into a concrete style based on the OS version, so Auto itself is
' never stored or returned.
Namespace RenraRia.Skin
Public Module Skin
    Public Enum SkinStyleMember
        Auto = -1
        Vista = 0
        Windows8 = 1
    End Enum

    Private _SkinStyle As SkinStyleMember = SkinStyleMember.Vista

    Public Property SkinStyle() As SkinStyleMember
        Get
            Return _SkinStyle
        End Get
        Set(ByVal value As SkinStyleMember)
            Select Case value
                ' Major plus minor/100, e.g. OSVersion 6.1.7601 gives 6.01 and so Vista, while
                ' 6.2.9200 gives 6.02 and so Windows8.
                Case SkinStyleMember.Auto
                    'Grab Osversion
                    Dim s() As String = My.Computer.Info.OSVersion.Split("."c)
                    'rebuild version number
                    Dim version As Double = CType(s(0), Integer) + (CType(s(1), Double) / 100)
                    'check if vista is running
                    Select Case version
                        Case Is >= 6.02
                            _SkinStyle = SkinStyleMember.Windows8
                        Case Else
                            _SkinStyle = SkinStyleMember.Vista
                    End Select
                Case Else
                    _SkinStyle = value
            End Select
        End Set
    End Property
End Module
End Namespace
