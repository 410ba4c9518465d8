' Maps the Windows version string from My.Computer.Info to an OS member and keeps the result in a
' Static local, so parsing normally happens once. Major and minor numbers choose the family; where
' client and server share a version, the word "Server" in OSFullName decides.
Namespace RenraRia.Dialog.Routinen
Public Class OperatingSystem
    Public Shared Function WhichOS() As OS
        Static _OS As OS = OS.Undefined
        ' Any cached value above Undefined is returned directly; only Undefined triggers a new
        ' parse.
        If _OS > OS.Undefined Then Return _OS
        ' Split on dots, "6.1.7601" gives major 6, minor 1 and build 7601; that build is not 8400,
        ' so the result is Windows7, or Server2008R2 if OSFullName contains "Server".
        Dim ver() As String = My.Computer.Info.OSVersion.Split(".")
        Select Case CInt(ver(0))
            Case 4
                Select Case CInt(ver(1))
                    Case 90
                        _OS = OS.WindowsMe
                    Case Else
                        _OS = OS.NotSupported
                End Select
            Case 5
                Select Case CInt(ver(1))
                    Case 0
                        _OS = OS.Windows2000
                    Case 1
                        _OS = OS.XP
                    Case Else
                        _OS = OS.Server2003
                End Select
            Case 6
                Select Case CInt(ver(1))
                    Case 0
                        Select Case CInt(ver(2))
                            Case 6001
                                If My.Computer.Info.OSFullName.Contains("Server") Then
                                    _OS = OS.Server2008
                                Else
                                    _OS = OS.Vista
                                End If
                            Case Else
                                _OS = OS.Vista
                        End Select
                    Case 1
                        Select Case CInt(ver(2))
                            Case 8400
                                _OS = OS.Server2011
                            Case Else
                                If My.Computer.Info.OSFullName.Contains("Server") Then
                                    _OS = OS.Server2008R2
                                Else
                                    _OS = OS.Windows7
                                End If
                        End Select
                    Case 2
                        If My.Computer.Info.OSFullName.Contains("Server") Then
                            _OS = OS.Server2012
                        Else
                            _OS = OS.Windows8
                        End If
                    Case Else
                        ' Minor versions above 2 map to the last member from Enum.GetValues, which
                        ' lists members in ascending value order.
                        Dim vals() As Integer = [Enum].GetValues(GetType(OS))
                        _OS = CType(vals(vals.GetUpperBound(0)), OS)
                End Select
            Case Is < 4, Is > 100 ' hum was immer das 100 soll - damit später nicht umstellen :-)
                _OS = OS.NotSupported
            ' Reached only for majors 7 through 100, since 4 to 6 are handled above; they also get
            ' the highest-valued member.
            Case Else
                Dim vals() As Integer = [Enum].GetValues(GetType(OS))
                _OS = CType(vals(vals.GetUpperBound(0)), OS)
        End Select
        Return _OS
    End Function
End Class
End Namespace
