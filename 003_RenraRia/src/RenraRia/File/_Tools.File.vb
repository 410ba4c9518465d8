' Looks up a file's shell icon, display name and icon index through ShellFileInfo, with one
' overload taking a path and one taking a FileSystemInfo. Both pass the name and index back
' through ByRef parameters. They return Nothing instead of an icon when the index equals NoExist,
' when the icon's key is already in a supplied ImageList, or when any exception occurs. Neither
' overload adds the icon to the list; the caller does that with the key returned in strKey.
Option Explicit On
Option Strict On
Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices.Marshal
Imports System.ComponentModel
Imports System.IO
Imports RenraRia.File.ShellFileInfo

Namespace RenraRia.File

Public Class FileIcon

#Region "Methoden"

#Region "[Public"

#Region "GetDefaultIcon"

#Region "FilePath"

  Public Shared Function GetDefaultIcon _
    (ByVal FilePath As String,
     Optional _
     ByVal Flags _
       As SHGetFileInfoConstants _
       = (SHGetFileInfoConstants.Icon Or
          SHGetFileInfoConstants.SmallIcon),
     Optional _
     ByRef DisplayName _
       As String = "",
     Optional _
     ByRef Number _
       As Integer = 0,
     Optional _
     ByVal ImageList _
       As ImageList = Nothing,
     Optional _
     ByRef strKey _
       As String = "",
     Optional _
     ByVal NoExist _
       As Integer = -1) _
    As Drawing.Icon

    Try

      Dim Info As New ShellFileInfo(FilePath, Flags)
      DisplayName = Info.DisplayName
      Number = Info.ShellIcon_Nr

      ' NoExist defaults to -1, so an index of -1 returns no icon, while DisplayName and Number
      ' have already been set.
      If Number = NoExist Then Return Nothing

      If ImageList IsNot Nothing Then

        ' An empty key falls back to the icon index, so index 7 gives key "7"; because strKey is
        ' ByRef, the caller receives that key.
        If String.IsNullOrEmpty(strKey) Then strKey = Number.ToString

        ' Returning Nothing for a known key tells the caller the image is already stored under
        ' strKey.
        If ImageList.Images.ContainsKey(strKey) Then
          Return Nothing
        End If

        Return Info.ShellIcon

      Else

        Return Info.ShellIcon

      End If

    Catch ex As Exception

      Return Nothing

    End Try

  End Function

#End Region

#Region "FileInfo"

  Public Shared Function GetDefaultIcon _
    (ByVal File As FileSystemInfo,
     Optional _
     ByVal Flags _
       As SHGetFileInfoConstants _
       = (SHGetFileInfoConstants.Icon Or
          SHGetFileInfoConstants.SmallIcon),
     Optional _
     ByRef DisplayName _
       As String = "",
     Optional _
     ByRef Number _
       As Integer = 0,
     Optional _
     ByVal ImageList _
       As ImageList = Nothing,
     Optional _
     ByRef strKey _
       As String = "",
     Optional _
     ByVal NoExist _
       As Integer = -1) _
    As Drawing.Icon

    Try

      ' Only items whose AccessType is Local are queried; every other value returns Nothing before
      ' ShellFileInfo is created.
      Select Case File.AccessType

        Case AccessType.Local

          Dim Info As New ShellFileInfo(File.FullName, Flags)
          DisplayName = Info.DisplayName
          Number = Info.ShellIcon_Nr

          If Number = NoExist Then Return Nothing

          If ImageList IsNot Nothing Then

            If String.IsNullOrEmpty(strKey) Then strKey = Number.ToString

            If ImageList.Images.ContainsKey(strKey) Then
              Return Nothing
            End If

            Return Info.ShellIcon

          Else

            Return Info.ShellIcon

          End If

        Case Else

          Return Nothing

      End Select

    Catch ex As Exception

      Return Nothing

    End Try

  End Function

#End Region

#End Region

#End Region

#End Region

End Class
End Namespace
