' Keeps one process-wide skin style, starting as Vista, read and written through SkinStyle.
' Setting Auto never stores Auto: the setter reads the operating system version and stores a
' concrete style instead, while every other value is stored unchanged.
Imports System, System.Text, System.Runtime, System.Runtime.InteropServices, System.Collections.Generic, System.Collections

Namespace RenraRia.Skin
<System.Diagnostics.DebuggerStepThrough>
Public Module Skin
    Private _SkinStyle As SkinStyleMember = SkinStyleMember.Vista
    Public Property SkinStyle() As SkinStyleMember
        Set(value As SkinStyleMember)
            Select Case value
                Case SkinStyleMember.Auto
                    '// This code also makes our library future-proof for Windows 9 and up
                    Dim strArray() As String = My.Computer.Info.OSVersion.Split("."c)
                    ' Major plus minor/100: major 6, minor 1 gives 6.01 and picks Windows8, while
                    ' major 6, minor 0 gives 6.00 and falls to Vista. The version text needs at
                    ' least two numeric parts, or the index or conversion throws.
                    Dim dblWinVersion As Double = CInt(strArray(0)) + CDbl(strArray(1)) / 100  'Get the OS Version
                    Select Case dblWinVersion
                        Case Is >= 6.01
                            _SkinStyle = SkinStyleMember.Windows8
                        Case Is >= 6.02
                            _SkinStyle = CType(1, SkinStyleMember)
                        Case Else
                            _SkinStyle = SkinStyleMember.Vista
                    End Select
                Case Else
                    _SkinStyle = value
            End Select
        End Set
        Get
            Return _SkinStyle
        End Get
    End Property
    Public Enum SkinStyleMember As Integer
        Auto = -1
        Vista = 0
        Windows8 = 1
        ''' <summary>
        ''' Windows10 shares value 1 with Windows8, so the two cannot be told apart once stored.
        ''' </summary>
        Windows10 = Windows8
        Office2003 = 2
        Office2007 = 3
    End Enum
End Module
End Namespace
