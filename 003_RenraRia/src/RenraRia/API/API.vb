Imports Microsoft.VisualBasic.FileIO

Namespace RenraRia.API

    ''' <summary>
    ''' Dateioperationen der Shell für Dateiansicht und Ordnerbaum: Kopieren und Verschieben von Dateien
    ''' und Ordnern an ihre Zielpfade, Löschen (wahlweise in den Papierkorb), zuletzt verwendete Dokumente.
    ''' </summary>
    Public NotInheritable Class API

        ''' <summary>Ergebnis einer Shell-Operation</summary>
        Public Enum SysReturn
            Ok
            Cancel
            [Error]
        End Enum

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Kopiert jede Quelle (Datei oder Ordner) an den Zielpfad gleichen Indexes
        ''' </summary>
        Public Shared Function ShellCopy(ByVal Source As String(), ByVal Destination As String(), ByVal Owner As IntPtr) As Boolean
            Return Transfer(Source, Destination, False)
        End Function

        ''' <summary>
        ''' Verschiebt jede Quelle (Datei oder Ordner) an den Zielpfad gleichen Indexes
        ''' </summary>
        Public Shared Function ShellMove(ByVal Source As String(), ByVal Destination As String(), ByVal Owner As IntPtr) As Boolean
            Return Transfer(Source, Destination, True)
        End Function

        Private Shared Function Transfer(ByVal Source As String(), ByVal Destination As String(), ByVal Move As Boolean) As Boolean
            If Source Is Nothing OrElse Destination Is Nothing OrElse Source.Length <> Destination.Length Then Return False
            For i As Integer = 0 To Source.GetUpperBound(0)
                If String.Equals(Source(i), Destination(i), StringComparison.OrdinalIgnoreCase) Then Continue For
                If IO.Directory.Exists(Source(i)) Then
                    If Move Then
                        FileSystem.MoveDirectory(Source(i), Destination(i), False)
                    Else
                        FileSystem.CopyDirectory(Source(i), Destination(i), False)
                    End If
                ElseIf IO.File.Exists(Source(i)) Then
                    If Move Then
                        FileSystem.MoveFile(Source(i), Destination(i), False)
                    Else
                        FileSystem.CopyFile(Source(i), Destination(i), False)
                    End If
                Else
                    Return False
                End If
            Next
            Return True
        End Function

        ''' <summary>
        ''' Löscht die Dateien und Ordner, in den Papierkorb, wo es einen gibt und RecycleBin gesetzt ist
        ''' </summary>
        Public Shared Function ShellErase(ByVal Files As String(), ByVal RecycleBin As Boolean, ByVal Confirm As Boolean, ByVal Owner As IntPtr) As SysReturn
            If Files Is Nothing Then Return SysReturn.Error
            If Confirm AndAlso RenraRia.MessageBox.Message.Show(Windows.Forms.Control.FromHandle(Owner), String.Join(vbCrLf, Files), "", RenraRia.MessageBox.eIcon.Question, RenraRia.MessageBox.eButton.YesNo, RenraRia.MessageBox.eButton.None, "") <> RenraRia.MessageBox.eButton.Yes Then Return SysReturn.Cancel
            Try
                For Each Item As String In Files
                    EraseItem(Item, RecycleBin)
                Next
            Catch ex As OperationCanceledException
                Return SysReturn.Cancel
            Catch ex As IO.IOException
                Return SysReturn.Error
            Catch ex As UnauthorizedAccessException
                Return SysReturn.Error
            End Try
            Return SysReturn.Ok
        End Function

        ''' <summary>
        ''' Löscht eine Datei oder einen Ordner (siehe ShellErase); False, wenn es misslang (ein Nein ist kein Fehler)
        ''' </summary>
        Public Shared Function ShellErase(ByVal File As String, ByVal RecycleBin As Boolean, ByVal Confirm As Boolean, ByVal Owner As IntPtr) As Boolean
            Return ShellErase(New String() {File}, RecycleBin, Confirm, Owner) <> SysReturn.Error
        End Function

        Private Shared Sub EraseItem(ByVal Item As String, ByVal RecycleBin As Boolean)
            ' Papierkorb gibt es nur unter Windows; sonst wird endgültig gelöscht
            Dim Recycle As RecycleOption = If(RecycleBin AndAlso Environment.OSVersion.Platform = PlatformID.Win32NT, RecycleOption.SendToRecycleBin, RecycleOption.DeletePermanently)
            If IO.Directory.Exists(Item) Then
                If Recycle = RecycleOption.DeletePermanently Then
                    IO.Directory.Delete(Item, True)
                Else
                    FileSystem.DeleteDirectory(Item, UIOption.OnlyErrorDialogs, Recycle)
                End If
            ElseIf IO.File.Exists(Item) Then
                If Recycle = RecycleOption.DeletePermanently Then
                    IO.File.Delete(Item)
                Else
                    FileSystem.DeleteFile(Item, UIOption.OnlyErrorDialogs, Recycle)
                End If
            End If
        End Sub

        <Runtime.InteropServices.DllImport("shell32.dll", CharSet:=Runtime.InteropServices.CharSet.Unicode)>
        Private Shared Sub SHAddToRecentDocs(ByVal Flags As UInteger, ByVal Path As String)
        End Sub

        ''' <summary>
        ''' Trägt die Datei in die zuletzt verwendeten Dokumente der Shell ein (nur unter Windows)
        ''' </summary>
        Public Shared Sub RecentDocsAdd(ByVal FileName As String)
            If Environment.OSVersion.Platform <> PlatformID.Win32NT Then Exit Sub
            Const SHARD_PATHW As UInteger = 3
            SHAddToRecentDocs(SHARD_PATHW, FileName)
        End Sub

    End Class

End Namespace
