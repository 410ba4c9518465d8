#Region "Direkte Imports"

Imports System.IO
Imports Microsoft.VisualBasic
Imports RenraRia

#End Region

Namespace RenraRia.Link
    <HideModuleName()>
    Public Module LinkMove
#Region "Suchfunktionen"

        ''' <summary>Findet den Realpfad des Links</summary>
        ''' <param name="as">Pfad des Links. Der Pfad wird automatisch angepasst</param>
        ''' <remarks><para>Diese Funktion sucht sich den Dateinamen des Links ohne Erweiterung. 
        ''' Sie sucht diese Datei dann *.lnk und lädt den Link der gefunden wurde. So wird dann Iterativ der Datei
        ''' durchlaufen. Wenn der gesuchte Link übereinstimmt. bricht er ab.</para>
        ''' <para>Die Funktion ersetzt einen Lnk durch den Inhalt. CreateDirectories durch WIN7 eingebaut</para></remarks>
        Public Function FindRealFile(ByVal [as] As String) As String
            Dim ExitSearch As Boolean = True
            '* Dateiname
            Dim FName$ = System.IO.Path.GetDirectoryName([as])
            Dim FileR$ = System.IO.Path.Combine(FName, System.IO.Path.GetFileNameWithoutExtension([as]))
            Dim fDepp$ = [as]
            Dim Gesehen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {fDepp}
            Dim Lnk$ = FileR & StringDecoder.DecodeString("*ůɬͪ")
            Do
                While (File.Exists(Lnk))
                    Using shortcut As New ShellLink(Lnk)
                        [as] = shortcut.Target
                        Lnk = System.IO.Path.ChangeExtension([as], StringDecoder.DecodeString("*ůɬͪ"))
                        If (Not Gesehen.Add([as])) Then
                            ExitSearch = False
                            Exit While
                        End If
                    End Using
                End While
                If (File.Exists([as])) Then Return [as]
                ' Lnk wieder anpassen, sonst wird nur die Datei gelöscht
                If (ExitSearch AndAlso File.Exists(Lnk)) Then
                    Using shortcut As New ShellLink(Lnk)
                        [as] = shortcut.Target
                        Lnk = System.IO.Path.ChangeExtension([as], StringDecoder.DecodeString("*ůɬͪ"))
                    End Using
                Else
                    Exit Do
                End If
            Loop
            If IO.Directory.Exists(IO.Path.GetDirectoryName([as])) = False Then
                ' Ordner erstellen
                Try
                    System.IO.Directory.CreateDirectory(IO.Path.GetDirectoryName([as]))
                Catch ex As Exception
                    Throw New ApplicationException("", ex)
                End Try
            End If
            Return [as]
        End Function

        ''' <summary>Findet den Realpfad des Links</summary>
        ''' <param name="as">Pfad des Links. Der Pfad wird automatisch angepasst</param>
        ''' <param name="by">Pfad des Links ( .lnk ). Nach ihm wird gefiltert</param>
        ''' <remarks><para>Diese Funktion sucht sich den Dateinamen des Links ohne Erweiterung. 
        ''' Sie sucht diese Datei dann *.lnk und lädt den Link der gefunden wurde. So wird dann Iterativ der Datei
        ''' durchlaufen. Wenn der gesuchte Link übereinstimmt. bricht er ab.</para>
        ''' <para>Die Funktion ersetzt einen Lnk durch den Inhalt. CreateDirectories durch WIN7 eingebaut</para></remarks>
        Public Function FindRealFile(ByVal [as] As String, ByVal by As String) As String
            Dim ExitSearch As Boolean = True
            '* Dateiname
            Dim FName$ = System.IO.Path.GetDirectoryName([as])
            Dim FileR$ = System.IO.Path.Combine(FName, System.IO.Path.GetFileNameWithoutExtension([as]))
            Dim fDepp$ = [as]
            Dim Gesehen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {fDepp}
            Dim Lnk$ = System.IO.Path.Combine(FName, System.IO.Path.GetFileNameWithoutExtension(by)) & StringDecoder.DecodeString("*ůɬͪ")
            Do
                While (File.Exists(Lnk))
                    Using shortcut As New ShellLink(Lnk)
                        [as] = shortcut.Target
                        Lnk = System.IO.Path.Combine(System.IO.Path.GetDirectoryName([as]), System.IO.Path.GetFileNameWithoutExtension(by)) & StringDecoder.DecodeString("*ůɬͪ")
                        If (Not Gesehen.Add([as])) Then
                            ExitSearch = False
                            Exit While
                        End If
                    End Using
                End While
                If (File.Exists([as])) Then Return [as]
                ' Lnk wieder anpassen, sonst wird nur die Datei gelöscht
                If (ExitSearch AndAlso File.Exists(Lnk)) Then
                    Using shortcut As New ShellLink(Lnk)
                        [as] = shortcut.Target
                        Lnk = System.IO.Path.Combine(System.IO.Path.GetDirectoryName([as]), System.IO.Path.GetFileNameWithoutExtension(by)) & StringDecoder.DecodeString("*ůɬͪ")
                    End Using
                Else
                    Exit Do
                End If
            Loop
            If IO.Directory.Exists(IO.Path.GetDirectoryName([as])) = False Then
                ' Ordner erstellen
                Try
                    System.IO.Directory.CreateDirectory(IO.Path.GetDirectoryName([as]))
                Catch ex As Exception
                    Throw New ApplicationException("", ex)
                End Try
            End If
            Return [as]
        End Function

#End Region
    End Module
End Namespace
