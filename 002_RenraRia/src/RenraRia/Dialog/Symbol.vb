#Region "Direkte Imports"

Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic
Imports RenraRia

#End Region

Namespace RenraRia.Dialog
Public Module Symbol

#Region "API"

    Private Declare Function ExtractIcon Lib "shell32.dll" Alias "ExtractIconA" (ByVal hInst As Integer, ByVal lpszExeFileName As String, ByVal nIconIndex As Integer) As Integer
    Private Declare Function DestroyIcon Lib "user32.dll" (ByVal hIcon As Integer) As Integer

#End Region

#Region "Public"

    ''' <summary>Enthält die Icons der bereitgestellten Datei</summary>
    ''' <param name="as">Zu öffnende Datei</param>
    ''' <returns>Anzahl der gefundenen Icons</returns>
    ''' <remarks>Diese Funktion findet die Icons aller EXE, DLL und ICO Dateien.
    ''' ICO öffnet korrekterweise '0 als Anzahl der Icons', während z.B. eine 
    ''' EXE Datei Kern32.dll nur 1 enthält.
    ''' <example>
    ''' <code>
    ''' Dim Anzahl As Integer = Dialog.CountFileIcons("C:\Windows\notepad.exe", Me)
    ''' if (Anzahl > 0) Then
    ''' For I As Integer = 0 To Anzahl Step 1
    '''     CBoxSymbol.Items.Add((Dialog.ExtractFileIcon("C:\Windows\notepad.exe", Me, I)))
    ''' Next I
    ''' Else
    '''     MsgBox("Das Icon konnte nicht gefunden werden")
    ''' End If
    ''' </code>
    ''' </example></remarks>
    Public Function CountFileIcons(ByVal [as] As String, ByVal by As Form) As Integer
        If (IO.File.Exists([as]) = Not True) Then Throw New Path.PathException("", Path.PathException.ErrCode.FileNotFound, "", [as])
        ' Übergebe die Shell-API um die Anzahl der Symbole zu erhalten
        Return ExtractIcon(by.Handle.ToInt32(), [as], -1)
    End Function

    ''' <summary>Extrahiert das Icon niederDiesem Index</summary>
    ''' <param name="as">Datei, welche geöffnet wird</param>
    ''' <param name="by">Form, der das geöffnet wird</param>
    ''' <param name="do">Index des Icons</param>
    ''' <returns>Geöffnete Datei mit dem angegbenen Index</returns>
    ''' <remarks>Diese Funktion findet die Icons aller EXE, DLL und ICO Dateien.
    ''' ICO öffnet korrekterweise '0 als Anzahl der Icons', während z.B. eine 
    ''' EXE Datei Kern32.dll nur 1 enthält.
    ''' <example>
    ''' <code>
    ''' Dim Anzahl As Integer = Dialog.CountFileIcons("C:\Windows\notepad.exe", Me)
    ''' if (Anzahl > 0) Then
    ''' For I As Integer = 0 To Anzahl Step 1
    '''     CBoxSymbol.Items.Add((Dialog.ExtractFileIcon("C:\Windows\notepad.exe", Me, I)))
    ''' Next I
    ''' Else
    '''     MsgBox("Das Icon konnte nicht gefunden werden")
    ''' End If
    ''' </code>
    ''' </example></remarks>
    Public Function ExtractFileIcon(ByVal [as] As String, ByVal by As Form, ByVal [do] As Integer) As Drawing.Icon
        ' Enthält den Pointer zum Icon (HIcon)
        Dim iconPointer As Integer
        Try
            If (([do]) < 0) Then Return Nothing
            If (([do]) >= ExtractIcon(by.Handle.ToInt32(), [as], -1)) Then Return Nothing
            '  Das Icon aus der Datei laden, den HIcon dabei festhalten
            ' um es wiederum in Icon umzuwandeln und den HIcon wieder zu löschen
            iconPointer = ExtractIcon(by.Handle.ToInt32(), [as], [do])
            Try
                Return CType(Drawing.Icon.FromHandle(New IntPtr(iconPointer)).Clone(), Drawing.Icon)
            Finally
                ' Den Handle aufgeben
                DestroyIcon(iconPointer)
            End Try
        Catch ex As Exception
            Throw New Path.PathException(ex.Message, ex, Path.PathException.ErrCode.InnerException, "", [as])
        End Try
    End Function

#End Region
End Module
End Namespace
