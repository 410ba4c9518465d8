Namespace RenraRia.Dialog.Routinen
  ''' <summary>
  ''' Windows Operating System versions by version number
  ''' </summary>
  Public Enum OS
    Undefined ' = 0.0

    ''' <summary>
    ''' Mac OSX
    ''' </summary>
    NotSupported

    ''' <summary>
    ''' Windows Millennium Edition
    ''' </summary>
    WindowsMe
    ''' <summary>
    ''' Windows 2000
    ''' </summary>
    Windows2000 ' = 5.0

    ''' <summary>
    ''' Windows XP (both 32- and 64-bit)
    ''' </summary>
    XP ' = 5.1

    ''' <summary>
    ''' Windows Server 2003
    ''' </summary>
    Server2003 ' = 5.2
    ''' <summary>
    ''' Windows Vista (both 32- and 64-bit)
    ''' </summary>
    Vista ' = 6.0
    ''' <summary>
    ''' Windows Server 2008 (both 32- and 64-bit)
    ''' </summary>
    Server2008 ' = 6.0
    ''' <summary>
    ''' Windows 7 (both 32- and 64-bit)
    ''' </summary>
    Windows7 ' = 6.1
    ''' <summary>
    ''' Windows Server 2008 R2 (64-bit only)
    ''' </summary>
    Server2008R2 ' = 6.1
    ''' <summary>
    ''' Windows Server 2011 (64-bit only)
    ''' </summary>
    Server2011 ' = 6.2
    ''' <summary>
    ''' Windows 8 (both 32- and 64-bit)
    ''' </summary>
    Windows8 ' = 6.2
    ''' <summary>
    ''' Windows Server 2012
    ''' </summary>
    Server2012 ' = 6.3
    ''' <summary>
    ''' Windows 8.1 (both 32- and 64-bit)
    ''' </summary>
    Windows8_1 ' = 6.3

    ''' <summary>
    ''' Windows 10 (both 32- and 64-bit)
    ''' </summary>
    Windows10
  End Enum
End Namespace
