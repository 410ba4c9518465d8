Namespace RenraRia.Network

    ''' <summary>
    ''' Anmeldung an einem Server des Netzwerks: fragt Benutzername und Kennwort ab.
    ''' </summary>
    Public NotInheritable Class ConnectDialog

        ''' <summary>
        ''' Private constructor: the dialog is only reached through the shared ConnectNetDialog.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Zeigt den Anmeldedialog für den Server; True, wenn mit OK bestätigt (User und Password sind dann gesetzt)
        ''' </summary>
        Public Shared Function ConnectNetDialog(ByVal Server As String, ByRef User As String, ByRef Password As String) As Boolean
            ' The form is built in code and disposed by Using on every path, including the early
            ' Return False; the server name becomes its title.
            Using Dialog As New Form With {.Text = Server, .FormBorderStyle = FormBorderStyle.FixedDialog, .StartPosition = FormStartPosition.CenterParent,
                                           .MinimizeBox = False, .MaximizeBox = False, .ShowInTaskbar = False, .ClientSize = New Size(300, 110)}
                ' Incoming ByRef values prefill the boxes, with Nothing shown as an empty string.
                Dim UserBox As New TextBox With {.Text = If(User, ""), .Location = New Point(100, 12), .Width = 188}
                Dim PasswordBox As New TextBox With {.Text = If(Password, ""), .Location = New Point(100, 42), .Width = 188, .UseSystemPasswordChar = True}
                Dim OkButton As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(132, 76)}
                Dim CancelButton As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(213, 76)}
                Dialog.Controls.AddRange({New Label With {.Text = "User", .Location = New Point(12, 15), .AutoSize = True}, UserBox,
                                          New Label With {.Text = "Password", .Location = New Point(12, 45), .AutoSize = True}, PasswordBox,
                                          OkButton, CancelButton})
                ' Enter presses OK and Escape presses Cancel.
                Dialog.AcceptButton = OkButton
                Dialog.CancelButton = CancelButton
                ' Cancel, Escape or closing the window returns False and leaves User and Password
                ' exactly as passed in; they are written only after OK.
                If Dialog.ShowDialog() <> DialogResult.OK Then Return False
                User = UserBox.Text
                Password = PasswordBox.Text
                Return True
            End Using
        End Function

    End Class

End Namespace
