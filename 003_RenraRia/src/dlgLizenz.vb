' A registration dialog where the user enters a name, e-mail and key. The timed constructor
' appends the days and hours:minutes elapsed since a given start to the title. Pasting tab- or
' line-separated clipboard text into the name box spreads its pieces over the three fields. OK and
' Cancel set DialogResult before closing.
Imports System.Windows.Forms

Public Class dlgLizenz

    Public Sub New(StartZeit As Date)

        Call InitializeComponent()

        Dim Diff As TimeSpan = Now - StartZeit

        HelpProvider.HelpNamespace = AppFunctions.HelpProvider()
        ' Hours and minutes are rounded by CType, not truncated: 2 days 5 h 7.2 min gives
        ' TotalHours 53.12 → 53 Mod 24 = 5 and TotalMinutes 3187.2 → 3187 Mod 60 = 7, so the title
        ' gets ": 2 (05:07".
        Me.Text &= ": " & Diff.Days.ToString & " (" & (CType(Diff.TotalHours, Int64) Mod 24).ToString("00") & ":" & (CType(Diff.TotalMinutes, Int64) Mod 60).ToString("00")

    End Sub

    Public Sub New()
        MyBase.New()
        Call InitializeComponent()


    End Sub

    Protected Overrides Sub OnShown(e As EventArgs)
        ' The name text is pre-selected, so typing replaces it.
        txtRegName.Focus()
        txtRegName.SelectAll()
        MyBase.OnShown(e)
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Me.DialogResult = DialogResult.OK
        Call Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Call Me.Close()
    End Sub

    Private Sub btnLicense_Click(sender As Object, e As EventArgs) Handles btnLicense.Click
        Call dk.Go()
    End Sub

    Private Sub txtRegName_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles txtRegName.PreviewKeyDown
        Select Case e.KeyData
            ' KeyData holds key plus modifiers, so only these exact combinations match.
            Case Keys.Insert + Keys.Shift, Keys.V + Keys.Control   'Shift-Insert, Ctrl-V
                Dim SenderBox As TextBox = CType(sender, TextBox)
                Dim Clip As String = ""

                Try
                    If Clipboard.ContainsText Then
                        Clip = Clipboard.GetText(TextDataFormat.Text)
                        Clipboard.Clear()
                    Else
                        Exit Sub
                    End If
                Catch ex As Exception
                End Try

                ' Only text holding a tab or line feed is split into fields.
                If Clip.Contains(vbTab) OrElse Clip.Contains(vbLf) Then

                    If Clip.Contains("<") Then
                        Dim tmp() As String = Clip.Split({"<"},
                                                   StringSplitOptions.RemoveEmptyEntries)
                        ' "A<b@c" gives two pieces; the second holds "@", so "b@c" is used. With
                        ' three pieces the middle one is used. With more than three, Clip stays
                        ' unchanged.
                        Select Case tmp.Length
                            Case 0
                                Exit Sub
                            Case 1
                                Clip = tmp(0)
                            Case 2
                                If tmp(1).Contains("@") Then
                                    Clip = tmp(1)
                                Else
                                    Clip = tmp(0)
                                End If
                            Case 3
                                Clip = tmp(1)
                        End Select
                    End If

                    ' Splitting on LF alone leaves any CR attached to the pieces.
                    Dim lic() As String = Clip.Split({vbTab, vbLf},
                                                   StringSplitOptions.RemoveEmptyEntries)

                    ' Pieces fill name, e-mail and key in that order. Each optional label prefix
                    ' is cut before the value is stored.
                    Dim iCount As Integer = 0
                    If lic(iCount).StartsWith("Name: ") Then lic(iCount) = lic(iCount).Substring(5)
                    Clipboard.Clear()
                    txtRegName.Select()
                    txtRegName.Clear()
                    txtRegName.Text = lic(iCount)
                    iCount += 1
                    If lic.Length > iCount AndAlso lic(iCount).StartsWith("Email: ") Then lic(iCount) = lic(iCount).Substring(6)
                    If lic.Length > iCount Then txtEMail.Text = lic(iCount)
                    iCount += 1
                    If lic.Length > iCount AndAlso lic(iCount).StartsWith("Key: ") Then lic(iCount) = lic(iCount).Substring(4)
                    If lic.Length > iCount Then txtKey.Text = lic(iCount)


                End If
                SenderBox = Nothing

        End Select
    End Sub
End Class
