Namespace RenraRia.Dialog.Routinen
#Region "ComboBox"
    Public Class ComboBox
        ''' <summary>
        ''' Fügt dem Dropdown die eingegebene Zeichenkette hinzu.
        ''' Falls ein Eintrag schon vorhanden ist, wird dieser nicht hinzugefügt.
        ''' </summary>
        ''' <param name="ComboBox">Die ComboBox</param>
        Public Shared Sub AddItem(ComboBox As System.Windows.Forms.ComboBox)
            With ComboBox
                If String.IsNullOrEmpty(.Text) Then Return
                If .FindStringExact(.Text) = -1 Then _
                    .Items.Add(.Text)
            End With 'ComboBox
        End Sub
        ''' <summary>
        ''' Fügt dem Dropdown die eingegebene Zeichenkette hinzu.
        ''' Falls ein Eintrag schon vorhanden ist, wird dieser nicht hinzugefügt.
        ''' </summary>
        ''' <param name="ComboBox">Die ComboBox</param>
        ''' <param name="Text">Der Text.</param>
        Public Shared Sub AddItem(ComboBox As System.Windows.Forms.ComboBox, Text As String)
            With ComboBox
                If String.IsNullOrEmpty(Text) Then Return
                If .FindStringExact(Text) = -1 Then
                    Try
                        .BeginUpdate() : .Items.Add(Text)
                    Finally : .EndUpdate()
                    End Try
                End If
            End With 'ComboBox
        End Sub
        ''' <summary>Löscht die Zeichenkette aus dem Dropdown.</summary>
        ''' <param name="ComboBox">Die ComboBox.</param>
        Public Shared Sub DelItem(ComboBox As System.Windows.Forms.ComboBox)
            With ComboBox
                If .SelectedIndex > -1 Then '...vorhanden
                    .Items.RemoveAt(.SelectedIndex) 'löschen
                    .Text = String.Empty 'Zeile löschen
                Else 'SelIndex.. nicht vorhanden
                    'dann in der Liste suchen:
                    Dim pos = .FindStringExact(.Text)
                    If pos > -1 Then
                        .Items.RemoveAt(pos)
                        .Text = String.Empty 'Zeile löschen
                    End If
                End If
            End With ' ComboBox
        End Sub
        ''' <summary>Löscht die Zeichenkette aus dem Dropdown.</summary>
        ''' <param name="ComboBox">Die ComboBox.</param>
        ''' <param name="Text">Der Text.</param>
        Public Shared Sub DelItem(ComboBox As System.Windows.Forms.ComboBox, Text As String)
            With ComboBox
                Dim Index = .SelectedIndex
                Dim pos = .FindStringExact(Text)
                If pos > -1 Then '...vorhanden
                    Try
                        .BeginUpdate() : .Items.RemoveAt(pos)
                    Finally : .EndUpdate()
                    End Try '..löschen
                    If Index = pos Then
                        If pos >= .Items.Count Then pos = .Items.Count - 1 'Back one
                        .SelectedIndex = pos
                    Else
                        If Index > pos Then .SelectedIndex -= 1
                    End If
                End If
            End With 'ComboBox
        End Sub
        Public Shared Sub InsertValue(ComboBox As System.Windows.Forms.ComboBox, Value As String, Optional SelStart As Integer = -1, Optional SelLen As Integer = -1)
            With ComboBox
                If SelStart < 0 Then SelStart = .SelectionStart
                If SelLen < 0 Then SelLen = .SelectionLength
                Dim text = .Text : If text Is Nothing Then text = String.Empty
                .Text = Left(text, SelStart) & Value & Mid(text, SelStart + 1 + SelLen)
                .SelectionStart = SelStart + Value.Length : .SelectionLength = 0
            End With 'ComboBox
        End Sub
    End Class
#End Region
End Namespace
