' Maps the dotted version from My.Computer.Info.OSVersion onto an OS value using the major number,
' the minor number and, in places, the build number. Client and server editions are told apart by
' searching OSFullName for text. The result is kept in a Static local, so later calls skip the
' parsing.
Namespace RenraRia.Dialog.Routinen
	Public Class OperatingSystem
		Public Shared Function WhichOS() As OS
			Static cached As OS = OS.Undefined

			' The cache only counts as filled above zero, so a result at or below zero is worked
			' out again on every call.
			If cached > 0 Then Return cached

			Dim parts As String() = My.Computer.Info.OSVersion.Split("."c)

			Select Case CInt(parts(0))
				Case 4
					If CInt(parts(1)) = 90 Then
						cached = OS.WindowsMe
					Else
						cached = OS.NotSupported
					End If
				Case 5
					Select Case CInt(parts(1))
						Case 0 : cached = OS.Windows2000
						Case 1 : cached = OS.XP
						Case Else : cached = OS.Server2003
					End Select
				Case 6
					Select Case CInt(parts(1))
						Case 0
							Select Case CInt(parts(2))
								Case 6001
									Try
										If My.Computer.Info.OSFullName.Contains("Server 2008") Then
											cached = OS.Server2008
										Else
											cached = OS.Vista
										End If
									Catch
										cached = OS.Vista
									End Try
								Case Else : cached = OS.Vista
							End Select
						Case 1
							' Example: "6.1.7601" is not build 8400, so OSFullName decides between
							' Server2008R2 and Windows7. If reading OSFullName fails, the client
							' edition is chosen.
							Select Case CInt(parts(2))
								Case 8400 : cached = OS.Server2011
								Case Else
									Try
										If My.Computer.Info.OSFullName.Contains("Server 2008") Then
											cached = OS.Server2008R2
										Else
											cached = OS.Windows7
										End If
									Catch
										cached = OS.Windows7
									End Try
							End Select
						Case 2
							Try
								If My.Computer.Info.OSFullName.Contains("Server 2012") Then
									cached = OS.Server2012
								Else
									cached = OS.Windows8
								End If
							Catch
								cached = OS.Windows8
							End Try
						Case 3 : cached = OS.Windows8_1
						Case Else
							Dim values As Integer() = DirectCast([Enum].GetValues(GetType(OS)), Integer())

							cached = CType(values(values.GetUpperBound(0)), OS)
					End Select
				Case 10 : cached = OS.Windows10
				Case Else
					' Majors below 4 or above 100 are NotSupported. Other unknown majors, like
					' unknown minors of major 6, take the value that comes last in Enum.GetValues.
					If CInt(parts(0)) < 4 OrElse CInt(parts(0)) > 100 Then cached = OS.NotSupported : Exit Select
					Dim values As Integer() = DirectCast([Enum].GetValues(GetType(OS)), Integer())

					cached = CType(values(values.GetUpperBound(0)), OS)
			End Select

			Return cached
		End Function
	End Class
End Namespace
