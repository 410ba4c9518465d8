#Region "Direkte Imports"

Imports System.Linq
Imports System.Windows.Forms

#End Region

Namespace RenraRia.Dialog.Routinen
    Public Class ListBox
#Region "Manipulationen"

        ''' <summary>Fügt die Combo hinzu, wenn der Wert vorhanden ist</summary>
        ''' <param name="as">Listbox, welche bearbeitet wird</param>
        ''' <param name="by">Wert, der hinzugefügt wird</param>
        ''' <param name="do">Position an der eingefügt wird</param>
        ''' <param name="fa">Vergleichsoption für das Finden. Voreinstellung ist 'Text'</param>
        ''' <remarks>Benötigt Imports System.Windows.Forms</remarks>
        Public Shared Sub AddSingleItem(ByVal [as] As System.Windows.Forms.ListBox, ByVal by As Object, Optional ByVal [do] As Integer = -1, Optional ByVal fa As CompareMethod = CompareMethod.Text)
            ' Keine Nullstrings weitergeben
            If (by Is Nothing) Then Return
            With [as]
                Select Case (fa)
                    Case CompareMethod.Text
                        ' Nur hinzufügen, wenn es auch den Eintrag noch nicht gibt
                        If (.FindStringExact(by.ToString()) > -1) Then Return
                    Case CompareMethod.Binary
                        ' Nur hinzufügen, wenn es auch den Eintrag noch nicht gibt
                        If (.Items.Contains(by)) Then Return
                End Select


                Select Case ([do])
                    Case Is < -3
                        .Items.Insert(0, by)
                    Case -3
                        If .SelectedIndex <> -1 Then
                            .Items.Insert(.SelectedIndex, by)
                        Else
                            .Items.Add(by)
                        End If
                    Case -2
                        .Items.Insert(.SelectedIndex + 1, by)
                    Case -1
                        .Items.Add(by)
                    Case Else
                        If ([do]) <= .Items.Count - 1 Then
                            .Items.Insert([do], by)
                        Else
                            .Items.Add(by)
                        End If
                End Select
            End With
        End Sub

        ''' <summary>Löscht den Wert aus der Liste</summary>
        ''' <param name="as">Listbox, welche bearbeitet wird</param>
        ''' <param name="by">Wert, der gelöscht wird</param>
        ''' <remarks>Benötigt Imports System.Windows.Forms</remarks>
        Public Shared Sub DelItem(ByVal [as] As System.Windows.Forms.ListBox, ByVal by As Object)
            With [as]
                ' Nur löschen, wenn es auch den Eintrag gibt
                If (Not .Items.Contains(by)) Then
                    Return
                End If
                .Items.Remove(by)
            End With
        End Sub

        ''' <summary>Löscht den Wert aus der Liste</summary>
        ''' <param name="as">Listbox, welche bearbeitet wird</param>
        ''' <param name="by">Index, an dem der Wert gelöscht wird</param>
        ''' <remarks>Benötigt Imports System.Windows.Forms</remarks>
        Public Shared Sub DelItem(ByVal [as] As System.Windows.Forms.ListBox, ByVal by%)
            With [as].Items
                ' Nicht löschen, falls die Liste leer ist
                If (.Count = 0) Then Return
                Select Case (by)
                    Case Is < -2
                        ' Ungültiger Index, nichts löschen
                    Case -2
                        If ([as].SelectedIndices.Count = 0) Then Exit Sub
                        Dim sltm% = [as].SelectedIndex
                        [as].BeginUpdate()
                        Try
                            For i As Integer = [as].SelectedIndices.Count - 1 To 0 Step -1
                                [as].Items.RemoveAt([as].SelectedIndices(i))
                            Next i
                            If ([as].Items.Count = 0) Then Exit Sub
                            ' if sltm was at or beyond item count
                            If (sltm >= [as].Items.Count) Then
                                ' then sltm is last item
                                [as].SelectedIndex = [as].Items.Count - 1
                            Else
                                [as].SelectedIndex = sltm
                            End If
                        Catch ex As Exception
                            ' do nothing
                        Finally
                            [as].EndUpdate()
                        End Try
                    Case -1
                        Select Case ([as].SelectedIndex)
                            Case -1
                                .RemoveAt((.Count - 1))
                            Case Else
                                by = [as].SelectedIndex
                                .RemoveAt([as].SelectedIndex)
                                If (by >= .Count) Then by = .Count - 1
                                [as].SelectedIndex = by
                        End Select
                    Case Else
                        If (by < .Count) Then
                            .RemoveAt(by)
                        Else
                            by = .Count - 1
                            '* Element muss gelöscht werden
                            .RemoveAt(by)
                        End If
                End Select
            End With
        End Sub

        ''' <summary>Bewegt die ausgewählten Elemente um eins hoch</summary>
        ''' <param name="as">Listbox, welche bearbeitet wird</param>
        ''' <remarks>Benötigt Imports System.Windows.Forms</remarks>
        Public Shared Sub MoveUp(ByVal [as] As System.Windows.Forms.ListBox)
            With [as]
                For i As Integer = 0 To .SelectedIndices.Count() - 1
                    Dim index = .SelectedIndices(i)
                    ' Nur hoch bewegen, falls ein Index vorhanden ist
                    If (index > 0) Then
                        .Items.Insert(index - 1, .Items.Item(index))
                        .SetSelected(index - 1, True)
                        .Items.RemoveAt(index + 1)
                    End If
                Next i
            End With
        End Sub

        ''' <summary>Bewegt die ausgewählten Elemente um eins runter</summary>
        ''' <param name="as">Listbox, welche bearbeitet wird</param>
        ''' <remarks>Benötigt Imports System.Windows.Forms</remarks>
        Public Shared Sub MoveDn(ByVal [as] As System.Windows.Forms.ListBox)
            With [as]
                For i As Integer = .SelectedIndices.Count() - 1 To 0 Step -1
                    Dim index = .SelectedIndices(i)
                    ' Nur runter bewegen, falls ein Index vorhanden ist
                    If (index < (.Items.Count() - 1)) Then
                        .Items.Insert(index + 2, .Items.Item(index))
                        .SetSelected(index + 2, True)
                        .Items.RemoveAt(index)
                    End If
                Next i
            End With
        End Sub

#End Region
    End Class
End Namespace
