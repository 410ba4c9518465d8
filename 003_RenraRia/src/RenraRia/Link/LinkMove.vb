' Resolves a path through a chain of link files that sit beside each target and share its base
' name plus a fixed suffix. Each link found is opened as a ShellLink, its Target becomes the
' current path, and the next link name is built from that target; a set of visited targets stops
' the walk on a cycle. The result is the first existing target, or the last path reached, and that
' result's folder is created if absent. The second overload takes the link base name from a
' separate reference file instead of from the path itself.
Namespace RenraRia.Link
#Region "Finden der echten Datei eines Symbols"
    ''' <summary>
    ''' Enthält die Methoden zum Auflösen verknüpfter Dateien.
    ''' </summary>
    <HideModuleName()>
    Public Module LinkMove
        ''' <summary>Sucht in der Verknüpfungstabelle (Compound Files) die Datei (ShellLink).</summary>
        Public Function FindRealFile(realfile As String) As String
            ' The starting path counts as seen, so a link chain leading back to it ends the walk.
            Dim iniPfad As String = System.IO.Path.GetDirectoryName(realfile),
                iniFile As String = System.IO.Path.Combine(iniPfad, System.IO.Path.GetFileNameWithoutExtension(realfile)),
                primFile As String = realfile,
                seenFiles As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {primFile},
                shlFile As String = iniFile & "*ůɬͪ",
                shlLoop As Boolean = True
            Do '...solange
                If IO.File.Exists(shlFile) Then
                    Using sLink As New ShellLink(shlFile)
                        realfile = sLink.Target 'Ausgabe des Symbolziels
                        shlFile = System.IO.Path.ChangeExtension(realfile, "*ůɬͪ") 'Verknüpft zum nächsten
                        ' A new target keeps following links without checking existence; a
                        ' repeated target clears shlLoop and falls through to the check below.
                        ' Continue Do leaves the Using, so the link is disposed either way.
                        If Not seenFiles.Add(realfile) Then shlLoop = False Else Continue Do
                    End Using
                End If
                ' Example: a.txt with a link a plus suffix pointing to b.txt, and no link for b:
                ' the walk reaches this check and returns b.txt if it exists.
                If System.IO.File.Exists(realfile) Then
                    Return realfile
                Else
                    ' One more hop is taken without recording its target; once shlLoop is False
                    ' the loop exits here.
                    If shlLoop AndAlso System.IO.File.Exists(shlFile) Then
                        Using sLink As New ShellLink(shlFile)
                            realfile = sLink.Target
                            shlFile = System.IO.Path.ChangeExtension(realfile, "*ůɬͪ")
                        End Using
                    Else
                        Exit Do 'Schleife beenden
                    End If
                End If
            Loop
            ' Reached when no existing target was found; the returned path may name a file that
            ' does not exist yet.
            If Not IO.Directory.Exists(System.IO.Path.GetDirectoryName(realfile)) Then
                Try
                    IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(realfile))
                Catch ex As Exception
                    Throw New ApplicationException("", ex)
                End Try
            End If
            Return realfile
        End Function
        ''' <summary>Sucht in der Verknüpfungstabelle (Compound Files) die Datei (ShellLink).</summary>
        Public Function FindRealFile(realfile As String, reffile As String) As String
            Dim iniPfad As String = System.IO.Path.GetDirectoryName(realfile),
                iniFile As String = System.IO.Path.Combine(iniPfad, System.IO.Path.GetFileNameWithoutExtension(realfile)),
                primFile As String = realfile,
                seenFiles As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {primFile},
                shlFile As String = System.IO.Path.Combine(iniPfad, System.IO.Path.GetFileNameWithoutExtension(reffile)) & "*ůɬͪ",
                shlLoop As Boolean = True
            Do '...solange
                If IO.File.Exists(shlFile) Then
                    Using sLink As New ShellLink(shlFile)
                        realfile = sLink.Target 'Ausgabe des Symbolziels
                        ' The link name always uses reffile's base name, placed in the folder of
                        ' the latest target.
                        shlFile = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(realfile), System.IO.Path.GetFileNameWithoutExtension(reffile)) & "*ůɬͪ"
                        If Not seenFiles.Add(realfile) Then shlLoop = False Else Continue Do
                    End Using
                End If
                If System.IO.File.Exists(realfile) Then
                    Return realfile
                Else
                    If shlLoop AndAlso IO.File.Exists(shlFile) Then
                        Using sLink As New ShellLink(shlFile)
                            realfile = sLink.Target
                            shlFile = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(realfile), System.IO.Path.GetFileNameWithoutExtension(reffile)) & "*ůɬͪ"
                        End Using
                    Else
                        Exit Do 'Schleife beenden
                    End If
                End If
            Loop
            If Not IO.Directory.Exists(System.IO.Path.GetDirectoryName(realfile)) Then
                Try
                    IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(realfile))
                Catch ex As Exception
                    Throw New ApplicationException("", ex)
                End Try
            End If
            Return realfile
        End Function

    End Module
#End Region
End Namespace
