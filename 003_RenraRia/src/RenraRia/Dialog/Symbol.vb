' Reads icons from executable or icon files through shell32 and user32 declares. CountFileIcons
' asks ExtractIcon for index -1, which the Win32 call answers with the number of icons in the
' file. ExtractFileIcon uses that count to reject out-of-range indices before extracting one
' native icon handle, turning it into a managed Icon and destroying the handle. A missing file or
' any failure surfaces as a PathException carrying the file path.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace RenraRia.Dialog

    Public Module Symbol
#Region "API Connection"
        ''' <summary>
        ''' Ansi variants; VBByRefStr passes the VB string by reference, and handles travel as
        ''' 32-bit Integer values.
        ''' </summary>
        Private Declare Function ExtractIcon Lib "shell32.dll" Alias "ExtractIconA" (ByVal hInst As Integer, <MarshalAs(UnmanagedType.VBByRefStr)>
                                       ByRef fileName As String, ByVal iconIndex As Integer) As Integer

        Private Declare Function DrawIcon Lib "user32.dll" Alias "DrawIcon" (ByVal hdc As Integer, ByVal x As Integer, ByVal y As Integer, ByVal hIcon As Integer) As Integer

        Private Declare Function ExtractIconEx Lib "shell32.dll" Alias "ExtractIconExA" (<MarshalAs(UnmanagedType.VBByRefStr)>
                                    ByRef fileName As String, ByVal iconIndex As Integer, ByRef iconLarge As Integer, ByRef iconSmall As Integer, ByVal icons As Long) As Integer

        Private Declare Function DestroyIcon Lib "user32.dll" Alias "DestroyIcon" (ByVal hIcon As Integer) As Integer

        Private Declare Function GetStockObject Lib "gdi32.dll" Alias "GetStockObject" (ByVal objectIndex As Integer) As Integer

        Private Declare Function DrawIconEx Lib "user32.dll" Alias "DrawIconEx" (ByVal hdc As Integer, ByVal x As Integer, ByVal y As Integer, ByVal hIcon As Integer,
                                    ByVal width As Integer, ByVal height As Integer, ByVal stepIfAniCur As Integer, ByVal hbrFlickerFreeDraw As Integer,
                                    ByVal flags As Integer) As Integer

#End Region ' API Member

        ''' <summary>Gibt die Anzahl der Icons in einer Datei zurück.</summary>
        Function CountFileIcons(filePath As String, Form As Form) As Integer
            If System.IO.File.Exists(filePath) Then
                ' Icon index -1 makes ExtractIcon return the icon count rather than a handle.
                Return Symbol.ExtractIcon(Form.Handle.ToInt32, filePath, -1)
            Else : Throw New Path.PathException("", Path.PathException.ErrCode.FileNotFound, "", filePath)
            End If
        End Function
        ''' <summary>Extrahiert das Icon aus der Datei.</summary>
        ''' <param name="filePath">Der Datei pfad.</param>
        ''' <param name="Form">Das aufrufende Form.</param>
        ''' <param name="index">Der ico-index der ersten Stelle ist 0, 1 ist der Index dem zweiten Icon in der Datei.</param>
        Function ExtractFileIcon(filePath As String, Form As Form, index As Integer) As Icon
            Try
                If (index < 0) Then
                    Return Nothing
                ElseIf (index >= Symbol.CountFileIcons(filePath, Form)) Then
                    Return Nothing
                Else
                    Dim IcResult As Integer = Symbol.ExtractIcon(Form.Handle.ToInt32, filePath, index)
                    Try
                        Dim Pointr As New IntPtr(IcResult)
                        ' The clone gives the caller its own Icon, so destroying the native handle
                        ' in Finally does not leave the returned object on a freed handle.
                        Return CType(Icon.FromHandle(Pointr).Clone(), Icon)
                    Finally : Symbol.DestroyIcon(IcResult) 'Icon entfernen
                    End Try
                End If
            Catch ex As Exception
                ' Every exception, including the PathException from CountFileIcons, is rewrapped
                ' with the InnerException code.
                Throw New Path.PathException(ex.Message, ex, Path.PathException.ErrCode.InnerException, "", filePath)
            End Try
        End Function

    End Module
End Namespace
