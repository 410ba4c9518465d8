' Wraps the Windows netapi32 functions for listing network servers, listing a host's shares and
' sending network messages, and turns the raw buffers they return into managed lists.
' GetSharesFromHost asks NetShareEnum for level 2 share records, retries at level 1 when access is
' denied, and walks the returned buffer record by record into a ShareCollection. GetServerList
' calls NetServerEnum at level 101 and reads each record as a ServerInfo. Every buffer the API
' allocates is released through NetApiBufferFree once its records have been copied into managed
' structures.
Imports System.Text
Imports System.Runtime.InteropServices


Namespace RenraRia.Network
Public Module ShareModule

	Declare Unicode Function NetServerEnum Lib "netapi32.dll" Alias "NetServerEnum" _
			(
			ByVal ServerName As Text.StringBuilder,
			ByVal Level As Integer,
			ByRef Buffer As IntPtr,
			ByVal PrefMaxLen As Integer,
			ByRef EntriesRead As Integer,
			ByRef TotalEntries As Integer,
			ByVal ServerType As Types,
			ByVal Domain As Text.StringBuilder,
			ByVal ResumeHandle As IntPtr) As ErrorCodes


	Declare Unicode Function NetShareEnum Lib "netapi32.dll" Alias "NetShareEnum" _
			(
			ByVal ServerName As Text.StringBuilder,
			ByVal Level As Integer,
			ByRef Buffer As IntPtr,
			ByVal PrefMaxLen As Integer,
			ByRef EntriesRead As Integer,
			ByRef TotalEntries As Integer,
			ByRef ResumeHandle As Integer) As ErrorCodes


	Declare Unicode Function NetShareGetInfo Lib "netapi32.dll" Alias "NetShareGetInfo" (ByVal ServerName As String,
																					ByVal NetName As String,
																					ByVal Level As Integer,
																					ByRef Buffer As IntPtr) _
			As Integer


	<DllImport("netapi32.dll", CharSet:=CharSet.Unicode)>
	Private Function NetApiBufferFree(ByVal Buffer As IntPtr) _
			As <MarshalAs(UnmanagedType.I4)> ErrorCodes
	End Function

	<DllImport("Netapi32", CharSet:=CharSet.Unicode)> Private Function NetMessageBufferSend _
			(ByVal P1 As String, ByVal P2 As String,
			ByVal P3 As String, ByVal P4 As String,
			ByVal P5 As Integer) _
			As ErrorCodes
	End Function

	Public Function NetMessageSend(ByVal Server As String,
								ByVal MsgFrom As String,
								ByVal MsgTo As String,
								ByVal Message As String,
								ByVal Length As Integer) As Integer

		' Length << 1 doubles the character count into a byte count, because the strings are
		' marshalled as UTF-16 with two bytes per character; a 5-character message passes 10.
		NetMessageSend = NetMessageBufferSend(Server,
										MsgFrom, MsgTo,
										Message, Length << 1)
	End Function

	''' <summary>
	''' Holds the results of GetSharesFromHost.
	''' </summary>
	Public Structure ShareType
		''' <summary>
		''' The share name
		''' </summary>
		Dim Name As String
		''' <summary>
		''' The share path
		''' </summary>
		Dim Path As String
		''' <summary>
		''' The share type
		''' </summary>
		Dim Type As eShareType
		''' <summary>
		''' Share Description (remark) [may be nothing]
		''' </summary>
		Dim Remark As String

		Public Overrides Function ToString() As String
			' Joins the four fields with fixed separator strings; Remark may be Nothing, as the
			' field comment says.
			Return Name.ToString & "ȡ" & Path.ToString & "įȡ" & Type.ToString & "įȡ" & Remark.ToString
		End Function
	End Structure

	''' <summary>
	''' A list of shares
	''' </summary>
	Public Class ShareCollection
		''' <summary>
		''' The share information.
		''' </summary>
		Public Shares As New System.Collections.Generic.List(Of ShareType)
		''' <summary>
		''' Holds the number of disk shares added to the collection.
		''' </summary>
		Public ShareCount As Integer = 0

		''' <summary>
		''' Clear the collection and ShareCount.
		''' </summary>
		Public Sub Clear()
			Shares.Clear()
			ShareCount = 0
		End Sub

		''' <summary>
		''' Add a share to the collection
		''' </summary>
		''' <param name="Name">The share name</param>
		Public Sub Add(ByVal Name As String, ByVal Path As String, ByVal Type As eShareType, ByVal Remark As String)
			Dim NewItem As New ShareType
			With NewItem
				.Name = Name
				.Path = Path
				.Type = Type
				.Remark = Remark
			End With
			With Shares
				.Add(NewItem)
			End With
			' Only DiskTree (0) counts toward ShareCount. A disk share that also carries the
			' Special bit has the value -2147483648, not 0, so it is added to Shares but not
			' counted.
			Select Case Type
				Case 0
					ShareCount += 1
			End Select
		End Sub

		''' <summary>
		''' Sorts the list using a comparison.
		''' </summary>
		''' <remarks>Use this to sort the Shares list.</remarks>
		Public Sub Sort()
			Try
				' Failures during sorting are swallowed, leaving the list in whatever order Sort
				' reached.
				Shares.Sort(AddressOf Compare)
			Catch Exp As Exception

			End Try
		End Sub

		Private Function Compare(ByVal x As ShareType, ByVal y As ShareType) As Integer
			Try
				' Orders shares by name, ignoring case.
				Return String.Compare(x.Name, y.Name, True)
			Catch
				' Fallback ordering if the comparison throws: equal references count as equal, and
				' a Nothing name sorts after any other name.
				If x.Name Is y.Name Then
					Return 0
				ElseIf x.Name Is Nothing Then
					Return 1
				Else
					Return -1
				End If
			End Try
		End Function
	End Class

	''' <summary>
	''' Returns a list of shares on a Network host.
	''' </summary>
	''' <param name="Host">The network host</param>
	''' <remarks>Use eShareType.DiskTree to identity the shares you want.</remarks>
	Public Function GetSharesFromHost(ByVal Host As String) As ShareCollection
		Dim nRead As Integer
		Dim nTotal As Integer
		Dim nResume As Integer
		Dim st As New ShareCollection
		Dim Share302Size As Integer
		Dim Share2Size As Integer
		Dim tmpBuffer As IntPtr
		Dim sName As StringBuilder
		' Despite its name, Share2Size holds the NetShareEnum info level (2 or 1), and every later
		' branch tests it to choose the record layout.
		Share2Size = 2
		sName = New StringBuilder(Host)
		nResume = 0
		tmpBuffer = IntPtr.Zero
		Dim RetInt As ErrorCodes
		Try
			' A PrefMaxLen of -1 lets the API allocate a buffer large enough for all entries, so
			' one call returns the whole list and the resume handle is not reused.
			RetInt = NetShareEnum(sName, Share2Size, tmpBuffer, -1, nRead, nTotal, nResume)
			Select Case RetInt
				Case ErrorCodes.Success
				Case ErrorCodes.AccessDenied
					' Level 2 includes each share's path and permission fields and is commonly
					' refused to non-administrators; level 1 only returns name, type and remark,
					' so Path is stored as an empty string.
					Share2Size = 1
					RetInt = NetShareEnum(sName, Share2Size, tmpBuffer, -1, nRead, nTotal, nResume)
					If RetInt <> ErrorCodes.Success Then
						Throw New NetException(String.Format(ShareRes.AccessDenied, Host), RetInt)
					End If
				Case ErrorCodes.ServerNotStarted
					Throw New NetException(String.Format(ShareRes.NoShares, Host), RetInt)
				Case ErrorCodes.BadNetPath
					Throw New NetException(String.Format(ShareRes.BadNetPath, Host), RetInt)
				' Any other status throws, so the code below only runs after a successful call.
				Case Else
					Throw New NetException(String.Format(ShareRes.GenericError, Host), RetInt)
			End Select
			If ErrorCodes.Success = RetInt Then
				If nRead > 0 Then
					Dim newIP As Type
					Dim x As Integer
					' IIf evaluates both GetType branches and returns Object, hence the CType back
					' to Type.
					newIP = CType(IIf(2 = Share2Size,
									GetType(share_info_2), GetType(share_info_1)), Type)
					' The stride between records is the marshalled size of the chosen structure.
					' On a 64-bit process share_info_1 takes 24 bytes (pointer, int padded to 8,
					' pointer), so the third record starts 48 bytes into the buffer.
					Share302Size = System.Runtime.InteropServices.Marshal.SizeOf(newIP)
					Dim offset As IntPtr
					offset = tmpBuffer
					For x = 0 To nRead - 1
						If Share2Size = 1 Then
							Dim shareInfo As share_info_1
							shareInfo = CType(System.Runtime.InteropServices.Marshal.PtrToStructure(offset,
											newIP), share_info_1)
							st.Add(shareInfo.NetName, "", shareInfo.ShareType,
									shareInfo.Remark)

						Else
							Dim shareInfo As share_info_2
							shareInfo = CType(System.Runtime.InteropServices.Marshal.PtrToStructure(offset,
											newIP), share_info_2)
							st.Add(shareInfo.shi2_NetName, shareInfo.shi2_Path, shareInfo.shi2_type,
									shareInfo.shi2_Remark)
						End If
						offset = IntPtr.Add(offset, Share302Size)
					Next x
				End If
			End If
			Return st
		Finally
			' Runs even when a NetException was thrown above, so a buffer returned by the level 1
			' retry is still freed.
			If IntPtr.Zero <> tmpBuffer Then
				NetApiBufferFree(tmpBuffer)
			End If
		End Try
	End Function

	''' <summary>
	''' Returns the servers of the requested types.
	''' </summary>
	''' <param name="Domain">The domain to search, or nothing for the primary domain</param>
	''' <param name="ServerType">The server types to request</param>
	Public Function GetServerList(ByVal Domain As String, ByVal ServerType As Types) As List(Of ServerInfo)
		Dim Servers As List(Of ServerInfo)
		Dim nRead As Integer = 0
		Dim nTotal As Integer = 0
		Servers = New List(Of ServerInfo)
		Do
			Dim RetInt As ErrorCodes
			Dim tmpBuffer As IntPtr = IntPtr.Zero
			Dim info As ServerInfo
			If String.IsNullOrEmpty(Domain) Then
				' Level 101 is the record layout that ServerInfo mirrors. A Nothing domain makes
				' the API search the primary domain.
				RetInt = NetServerEnum(Nothing, 101, tmpBuffer, -1, nRead, nTotal, ServerType, Nothing, IntPtr.Zero)
			Else
				Dim sDomain As New StringBuilder(Domain)
				RetInt = NetServerEnum(Nothing, 101, tmpBuffer, -1, nRead, nTotal, ServerType, sDomain, IntPtr.Zero)
			End If
			' Partial results are accepted: MoreData, or any status with nRead above zero, still
			' copies the records that were returned.
			If RetInt = ErrorCodes.Success OrElse RetInt = ErrorCodes.MoreData OrElse nRead > 0 Then
				Dim offset As IntPtr = tmpBuffer
				For x As Integer = 0 To nRead - 1
					info = CType(System.Runtime.InteropServices.Marshal.PtrToStructure(offset,
									GetType(ServerInfo)), ServerInfo)
					' Advances by the marshalled size of ServerInfo to reach the next record.
					offset = New IntPtr(offset.ToInt64() + System.Runtime.InteropServices.Marshal.SizeOf(info))
					Servers.Add(info)
				Next x
			End If
			' The buffer is freed on each pass, after its records have been copied into managed
			' ServerInfo values.
			If IntPtr.Zero <> tmpBuffer Then
				Try
					NetApiBufferFree(tmpBuffer)
				Catch Exp As Exception
					System.Windows.Forms.MessageBox.Show(Exp.Message)
				End Try
			End If
		Loop Until nRead >= nTotal OrElse nRead = 0
		Return Servers
	End Function

	''' <summary>
	''' Meldungen beim Lesen der Freigaben ({0} = Rechner).
	''' </summary>
	Friend NotInheritable Class ShareRes
		''' <summary>
		''' Each message takes the host name as {0} and becomes the text of the NetException that
		''' GetSharesFromHost throws.
		''' </summary>
		Public Const AccessDenied As String = "Access to the shares of {0} denied."
		Public Const NoShares As String = "The server service of {0} is not started."
		Public Const BadNetPath As String = "The network path {0} was not found."
		Public Const GenericError As String = "The shares of {0} could not be read."
	End Class

	''' <summary>
	''' Win32 and network-management status codes returned by the imported functions.
	''' MaxPreferredLength is not a status; it is the -1 passed as PrefMaxLen.
	''' </summary>
	Enum ErrorCodes
		MaxPreferredLength = -1
		Success = 0
		AccessDenied = 5
		NotEnoughMemory = 8
		NetworkAccessDenied = 65
		InvalidParameter = 87
		BadNetPath = 53
		InvalidName = 123
		InvalidLevel = 124

		MoreData = 234

		BASE = 2100

		NetNotStarted = 2102
		RemoteOnly = 2106
		ServerNotStarted = 2114
		BufTooSmall = 2123
		RemoteErr = 2127
		WkstaNotStarted = 2138
		BadTransactConfig = 2141

		NetNameNotFound = 2310
		InvalidComputer = 2351
	End Enum

	Public Enum NetError
		Success = 0
		Base = 2100
		UnknownDevDir = 2116
		DuplicateShare = 2118
		BufTooSmall = 2123
	End Enum

	''' <summary>
	''' Sequential layout must match the native level 1 share record field for field, because
	''' PtrToStructure reads the fields in declaration order.
	''' </summary>
	<StructLayout(LayoutKind.Sequential)>
	Private Structure share_info_1
		<MarshalAs(UnmanagedType.LPWStr)> Dim NetName As String
		Dim ShareType As eShareType
		<MarshalAs(UnmanagedType.LPWStr)> Dim Remark As String
	End Structure

	<StructLayout(LayoutKind.Sequential)>
	Private Structure share_info_2
		<MarshalAs(UnmanagedType.LPWStr)> Dim shi2_NetName As String
		Dim shi2_type As eShareType
		<MarshalAs(UnmanagedType.LPWStr)> Dim shi2_Remark As String
		Dim shi2_permissions As Integer
		Dim shi2_max_uses As Integer
		Dim shi2_current_uses As Integer
		<MarshalAs(UnmanagedType.LPWStr)> Dim shi2_Path As String
		<MarshalAs(UnmanagedType.LPWStr)> Dim shi2_PassWd As String
	End Structure

	Public Enum eShareType
		DiskTree = 0
		PrintQ = 1
		Device = 2
		IPC = 3
		''' <summary>
		''' The high bit flags special shares and is combined with one of the base types above, so
		''' such values do not equal any single member.
		''' </summary>
		Special = -2147483648
	End Enum

	''' <summary>
	''' Platform identifiers reported in the first field of a level 101 server record.
	''' </summary>
	Public Enum PlatformID As UInteger
		DOS = 300
		OS2 = 400
		NT = 500
		OSF = 600
		VMS = 700
	End Enum

	''' <summary>
	''' Holds server information.
	''' </summary>
	<StructLayout(LayoutKind.Sequential)>
	Public Structure ServerInfo
		' The platform.
		<MarshalAs(UnmanagedType.U4)>
		Dim Platform_ID As PlatformID
		' The server name.
		<MarshalAs(UnmanagedType.LPWStr)>
		Dim Name As String
		' The major version.
		<MarshalAs(UnmanagedType.U4)>
		Dim VersionMajor As UInt32
		' The minor version.
		<MarshalAs(UnmanagedType.U4)>
		Dim VersionMinor As UInt32
		' The type.
		<MarshalAs(UnmanagedType.U4)>
		Dim Type As Types
		' Comment.
		<MarshalAs(UnmanagedType.LPWStr)>
		Dim Comment As String
	End Structure

	''' <summary>
	''' Server type to request.
	''' </summary>
	Public Enum Types As UInteger
		''' <summary>
		''' All workstations.
		''' </summary>
		WorkStation = &H1
		''' <summary>
		''' All computers that share files.
		''' </summary>
		Server = &H2
		SQLServer = &H4
		DomainCTRL = &H8
		DomainBAKCTRL = &H10
		TimeSource = &H20
		AFP = &H40
		Novell = &H80
		DomainMember = &H100
		PrintQServer = &H200
		DialinServer = &H400
		XenixServer = &H800
		ServerUNIX = &H800
		NT = &H1000
		WFW = &H2000
		ServerMFPN = &H4000
		Server_NT = &H8000
		PotentialBrowser = &H10000
		BackupBrowser = &H20000
		MasterBrowser = &H40000
		DomainMaster = &H80000
		ServerOSF = &H100000
		ServerVMS = &H200000
		Windows = &H400000
		DFS = &H800000
		Cluster_NT = &H1000000
		TerminalServer = &H2000000 'Windows Terminal Server.
		Cluster_VS_NT = &H4000000
		DCE = &H10000000 'IBM DSS.
		AlternateXPORT = &H20000000 'Return list for alternate transport.
		LocalListOnly = &H40000000 'Return local list only .
		DomainEnum = &H80000000UI
		All = &HFFFFFFFFUI
	End Enum

End Module
End Namespace
