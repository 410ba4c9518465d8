#Region "Direkte Imports"

Imports System.Windows.Forms

#End Region

Namespace RenraRia.Dialog.Routinen
    Public Class ComboBox
#Region "Manipulationen"

        ''' <summary>Fügt die Combo hinzu, wenn der Wert vorhanden ist</summary>
        ''' <param name="as">Combobox, welche bearbeitet wird</param>
        ''' <remarks>Benötigt Imports System.Windows.Forms</remarks>
        Public Shared Sub AddItem(ByVal [as] As System.Windows.Forms.ComboBox)
            With [as]
                ' Keine Nullstrings weitergeben
                If (String.IsNullOrEmpty(.Text)) Then Return
                ' Nur hinzufügen, wenn es auch den Eintrag noch nicht gibt
                If (.FindStringExact(.Text) = -1) Then .Items.Add(.Text)
            End With
        End Sub


        ''' <summary>Fügt die Combo hinzu, wenn der Wert vorhanden ist</summary>
        ''' <param name="as">Combobox, welche bearbeitet wird</param>
        ''' <param name="by">Wert, der hinzugefügt wird</param>
        ''' <remarks>Benötigt Imports System.Windows.Forms</remarks>
        Public Shared Sub AddItem(ByVal [as] As System.Windows.Forms.ComboBox, ByVal by$)
            With [as]
                ' Keine Nullstrings weitergeben
                If (String.IsNullOrEmpty(by)) Then Return
                ' Nur hinzufügen, wenn es auch den Eintrag noch nicht gibt
                If (.FindStringExact(by) = -1) Then
                    Try
                        .BeginUpdate()
                        .Items.Add(by)
                    Finally
                        .EndUpdate()
                    End Try

                End If
            End With
        End Sub

        ''' <summary>Löscht den Inhalt der CBox</summary>
        ''' <param name="as">Combobox, welche bearbeitet wird</param>
        ''' <remarks>Benötigt Import von System.Windows.Forms</remarks>
        Public Shared Sub DelItem(ByVal [as] As System.Windows.Forms.ComboBox)
            With [as]
                ' Farbcode löschen
                Select Case (.SelectedIndex)
                    Case Is > -1
                        .Items.RemoveAt(.SelectedIndex)
                        .Text = ""
                    Case Else
                        Dim Length% = .FindStringExact(.Text)
                        Select Case ([Length])
                            Case Is > -1
                                .Items.RemoveAt([Length])
                                .Text = ""
                        End Select
                End Select
            End With
        End Sub

        ''' <summary>Löscht den Inhalt der CBox</summary>
        ''' <param name="as">Combobox, welche bearbeitet wird</param>
        ''' <remarks>Benötigt Import von System.Windows.Forms</remarks>
        Public Shared Sub DelItem(ByVal [as] As System.Windows.Forms.ComboBox, ByVal by$)
            With [as]
                ' Farbcode löschen
                Dim last% = .SelectedIndex
                Dim pos% = .FindStringExact(by)
                Select Case (pos)
                    Case Is > -1
                        Try
                            .BeginUpdate()
                            .Items.RemoveAt(pos)
                        Finally
                            .EndUpdate()
                        End Try
                        Select Case (last)
                            Case (pos)
                                If (pos >= .Items.Count) Then pos = .Items.Count - 1
                                .SelectedIndex = pos
                            Case Is > pos
                                .SelectedIndex -= 1
                        End Select
                End Select
            End With
        End Sub

        ''' <summary>Fügt einen Wert an der Cursorposition hinzu</summary>
        ''' <param name="as">Combo, welche bearbeitet wird</param>
        ''' <param name="by">Einzufügendes Wort</param>
        ''' <param name="do">Startposition</param>
        ''' <param name="fa">Länge (bei -1 auf die Länge des vorhandenen Textes)</param>
        Public Shared Sub InsertValue(ByVal [as] As System.Windows.Forms.ComboBox, ByVal by$, Optional ByVal [do] As Integer = -1, Optional ByVal fa% = -1)
            ' Startposition
            If ([do]) < 0 Then [do] = [as].SelectionStart
            ' Anzahl der zu überschreibenden Zeichen
            If (fa) < 0 Then fa = [as].SelectionLength
            Dim Twist$ = [as].Text
            If (Twist Is Nothing) Then Twist = ""
            ' Ich nehme an KEIN TextEditor kann damit umgehen, wenn die Länge die eingegebenen
            ' Zeichen übertrifft
            [as].Text = Left(Twist, [do]) & by & Mid(Twist, [do] + 1 + fa)
            [as].SelectionStart = [do] + by.Length
            [as].SelectionLength = 0
        End Sub

#End Region
    End Class
End Namespace
