' Opens the Windows shell Properties dialog for a file path by filling a SHELLEXECUTEINFO record
' and passing it to ShellExecuteEx with the "properties" verb. PropertyDialog reports the result
' as text: an empty string on success, or the system error message on failure.
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.ComponentModel

Namespace RenraRia.File

Public Class FilePropertyDialog

#Region "Methoden"

#Region "[Private]"

#Region "ShellExecuteEx"

#Region "Deklarationen"

  ''' <summary>
  ''' Field order and types follow the native SHELLEXECUTEINFO layout, because the structure is
  ''' marshaled by position; reordering or resizing one field shifts every field after it.
  ''' </summary>
  Private Structure SHELLEXECUTEINFO
    Dim cbSize As Int32
    Dim fMask As Int32
    Dim hwnd As IntPtr
    <MarshalAs(UnmanagedType.LPTStr)>
    Dim lpVerb As String
    <MarshalAs(UnmanagedType.LPTStr)>
    Dim lpFile As String
    <MarshalAs(UnmanagedType.LPTStr)>
    Dim lpParameters As String
    <MarshalAs(UnmanagedType.LPTStr)>
    Dim lpDirectory As String
    Dim nShow As Int32
    Dim hInstApp As IntPtr
    Dim lpIDList As IntPtr
    <MarshalAs(UnmanagedType.LPTStr)>
    Dim lpClass As String
    Dim hkeyClass As IntPtr
    Dim dwHotKey As Int32
    Dim hIcon As IntPtr
    Dim hProcess As IntPtr
  End Structure

  ' ShellExecuteEx (shell32): stubs/Shell32.FilePropertyDialog.vb

  Private Const SW_SHOW As Int16 = 5
  Private Const SEE_MASK_INVOKEIDLIST As Int16 = 12

#End Region

#End Region

#End Region

#Region "[Public]"

#Region "PropertyDialog"

  Public Shared Function PropertyDialog _
    (FilePath As String) _
    As String

    Dim info As New SHELLEXECUTEINFO

    ' The shell reads cbSize to recognize the structure, so it must be the marshaled size rather
    ' than the managed one.
    info.cbSize =
      CType(System.Runtime.InteropServices.
              Marshal.SizeOf(info),
            Int32)

    info.lpVerb = "properties"
    info.lpFile = FilePath
    info.nShow = SW_SHOW
    ' SEE_MASK_INVOKEIDLIST has the shell resolve the "properties" verb through the item's shell
    ' handlers.
    info.fMask = SEE_MASK_INVOKEIDLIST

    ' A failure becomes a message string instead of an exception, so callers test for a non-empty
    ' result.
    If Not ShellExecuteEx(info) Then
      Dim ex As New Win32Exception _
        (System.Runtime.InteropServices.
           Marshal.GetLastWin32Error)
      Return ex.Message
    End If

    Return ""

  End Function

#End Region

#End Region

#End Region

End Class

End Namespace
