Imports System.IO
Imports System.Threading
Imports RenraRia.Dialog
Imports RenraRia.Localization
Imports RenraRia.MessageBox
Imports RenraRia.Hardware

Partial Public Class CopyCard
	Inherits System.Windows.Forms.Form
	Implements ILocalizationResource

#Region " Handler "

	''' <summary>
	''' cmbIndex has three counter modes: 0 uses one default counter (cDefLastIndex), 1 keeps a
	''' counter per year (cLastIndex plus the year), and 2 uses no counter. Tag holds the previous
	''' mode, so the current numIndex is first stored for the mode being left. The new mode's value
	''' is then loaded, for example leaving mode 1 with year 2023 stores under cLastIndex &amp;
	''' "2023".
	''' </summary>
	Private Sub cmbIndex_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbIndex.SelectedIndexChanged

		With DirectCast(sender, System.Windows.Forms.ComboBox)

			If .Tag IsNot Nothing Then
				Select Case CInt(.Tag)
					Case 0
						_Section.Key(cKey.cDefLastIndex) = numIndex.Value.ToString
					Case 1
						If Not String.IsNullOrEmpty(cmbYear.Text.Trim) Then
							_Section.Key(cKey.cLastIndex & cmbYear.Text.Trim) = numIndex.Value.ToString
						End If
					Case 2
				End Select
			End If

			.Tag = .SelectedIndex

			Select Case .SelectedIndex
				Case 0
					numIndex.Enabled = True
					cmbYear.Visible = False

					numIndex.Value = CInt(_Section.KeyExt(cKey.cDefLastIndex, cDef.cLastIndex))
				Case 1
					numIndex.Enabled = True
					cmbYear.Visible = True

					numIndex.Value = CInt(_Section.KeyExt(cKey.cLastIndex & cmbYear.Text.Trim, cDef.cLastIndex))
				Case 2
					cmbYear.Visible = False
					numIndex.Enabled = False
					numIndex.Value = 0
			End Select
		End With

	End Sub

	Private Sub cmbYear_KeyPress(sender As Object, e As KeyPressEventArgs) Handles cmbYear.KeyPress
		With DirectCast(sender, System.Windows.Forms.ComboBox)
			' Only the digits 0–9 (48–57) and backspace (8) pass; any other typed character is
			' swallowed.
			Select Case AscW(e.KeyChar)
				Case 48 To 57, 8
				Case Else
					e.Handled = True
			End Select
		End With

	End Sub

	''' <summary>
	''' Keeps the year between 1800 and 9999. An invalid entry shows a message and returns focus to
	''' the box; a valid one is added to the list, and its index goes into Tag.
	''' </summary>
	Private Sub cmbYear_Leave(sender As Object, e As EventArgs) Handles cmbYear.Leave
		With DirectCast(sender, System.Windows.Forms.ComboBox)
			If String.IsNullOrEmpty(.Text) Then Exit Sub

			.Text = .Text.Trim

			Const i As Integer = 1800
			Const j As Integer = 9999

			If .Text.Length = 0 Then Exit Sub

			If Not IsNumeric(.Text) Then
				Message.Show(Me, _Resources(8), cText.cEmpty, eIcon.Exclamation, eButton.Ok, eButton.None, cText.cEmpty)
				.Select()
			Else
				If CInt(.Text) < i Then
					Message.Show(Me, String.Format(_Resources(9), i, j), cText.cEmpty, eIcon.Exclamation, eButton.Ok, eButton.None, cText.cEmpty)
					.Select()
				ElseIf CInt(.Text) > j Then
					Message.Show(Me, String.Format(_Resources(9), i, j), cText.cEmpty, eIcon.Exclamation, eButton.Ok, eButton.None, cText.cEmpty)
					.Select()
				Else
					Routinen.ComboBox.AddItem(sender)

					.Tag = CInt(.FindStringExact(.Text))
				End If
			End If

		End With

	End Sub

	Private Sub cmbYear_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbYear.SelectedIndexChanged

		With DirectCast(sender, System.Windows.Forms.ComboBox)
			' Tag holds the index of the previous year, or -1 for a typed year that is not yet
			' listed. The counter is stored under the year being left before the new year's
			' counter is loaded.
			If .Tag Is Nothing Then
				If Not String.IsNullOrEmpty(.Text) Then
					.Text = .Text.Trim
					Dim lng As Integer = .FindStringExact(.Text)
					Select Case lng
						Case Is = -1
							Routinen.ComboBox.AddItem(sender)

							_Section.Key(cKey.cLastIndex & cmbYear.Text) = numIndex.Value.ToString
						Case Else
					End Select

				End If
			Else
				Select Case CInt(.Tag)
					Case -1
						If Not String.IsNullOrEmpty(.Text) Then
							.Text = .Text.Trim
							If .FindStringExact(.Text) = -1 Then
								Routinen.ComboBox.AddItem(sender)

								_Section.Key(cKey.cLastIndex & cmbYear.Text) = numIndex.Value.ToString
							End If
						End If
					Case Else
						If Not String.IsNullOrEmpty(cmbYear.Text.Trim) Then
							_Section.Key(cKey.cLastIndex & cmbYear.Items(CInt(.Tag)).ToString) = numIndex.Value.ToString
						End If
				End Select
			End If

			.Tag = .SelectedIndex

			Select Case cmbIndex.SelectedIndex
				Case 1
					If .SelectedIndex > -1 Then
						numIndex.Value = CInt(_Section.KeyExt(cKey.cLastIndex & .Items(.SelectedIndex).ToString, cDef.cLastIndex))
					End If
			End Select
		End With

	End Sub

	Private Sub cmbYear_VisibleChanged(sender As Object, e As EventArgs) Handles cmbYear.VisibleChanged

		With DirectCast(sender, System.Windows.Forms.ComboBox)
			' Hiding stores the counter for the shown year and adds that year to the list; showing
			' reloads the counter for the year.
			Select Case .Visible
				Case False
					If Not String.IsNullOrEmpty(cmbYear.Text) Then
						_Section.Key(cKey.cLastIndex & cmbYear.Text.Trim) = numIndex.Value.ToString
						Routinen.ComboBox.AddItem(sender)
					End If
				Case True
					numIndex.Value = CInt(_Section.KeyExt(cKey.cLastIndex & cmbYear.Text.Trim, cDef.cLastIndex))
			End Select
		End With

	End Sub

	''' <summary>
	''' Stores an edited counter at once for the current mode. CInt normalises the year key, so
	''' "02023" is stored under "2023".
	''' </summary>
	Private Sub numIndex_Leave(sender As Object, e As EventArgs) Handles numIndex.Leave
		Select Case cmbIndex.SelectedIndex
			Case 0
				_Section.Key(cKey.cDefLastIndex) = numIndex.Value
			Case 1
				If IsNumeric(cmbYear.Text) Then
					_Section.Key(cKey.cLastIndex & CInt(cmbYear.Text).ToString) = numIndex.Value.ToString
				End If
		End Select
	End Sub

	Private Sub cmdBatchUp_Click(sender As Object, e As EventArgs) Handles cmdBatchUp.Click
		Routinen.ListBox.MoveUp(lstDrives)
	End Sub

	Private Sub cmdBatchDown_Click(sender As Object, e As EventArgs) Handles cmdBatchDown.Click
		Routinen.ListBox.MoveDn(lstDrives)
	End Sub

	Private Sub lstDrives_KeyDown(sender As Object, e As KeyEventArgs) Handles lstDrives.KeyDown
		With DirectCast(sender, System.Windows.Forms.ListBox)
			Select Case e.KeyData
				Case Keys.Control Or Keys.A
					.SuspendLayout()
					.SelectedIndices.Clear()
					For i As Integer = 0 To .Items.Count - 1
						.SelectedIndices.Add(i)
					Next
					.ResumeLayout()
					e.Handled = True
				Case Keys.Control Or Keys.Down
					Routinen.ListBox.MoveDn(sender)
					e.Handled = True
				Case Keys.Control Or Keys.Up
					Routinen.ListBox.MoveUp(sender)
					e.Handled = True
				Case Keys.Enter
					OK_Button.PerformClick()
			End Select
		End With
	End Sub

#End Region

#Region " Routines "

	''' <summary>
	''' Selects every drive in the list; an empty list returns at once.
	''' </summary>
	Private Sub CheckAddition()
		If lstDrives.Items.Count = 0 Then Exit Sub

		lstDrives.SuspendLayout()
		lstDrives.BeginUpdate()

		Try
			With lstDrives.SelectedIndices
				.Clear()
				For i As Integer = 0 To lstDrives.Items.Count - 1
					.Add(i)
				Next
			End With
		Finally
			lstDrives.EndUpdate()
			lstDrives.ResumeLayout()
		End Try

	End Sub

	Private Sub EnableFileControls(ByVal enable As Boolean)
		OK_Button.Enabled = enable

		tlpOption.SuspendLayout()
		tlpOption.Enabled = enable
		tlpOption.ResumeLayout()

		tlpLw.SuspendLayout()
		tlpLw.Enabled = enable
		tlpLw.ResumeLayout()
	End Sub

#End Region

#Region " Workspace "

	''' <summary>
	''' The first PathParam whose GuiltyForPath accepts TestFile supplies Directory and TargetFile.
	''' With no match, the last entry is used and False is returned, so Params must hold at least
	''' one entry.
	''' </summary>
	Private Function GetDirByWildMatch(ByVal Params As List(Of PathParam), ByRef Directory As String, ByRef TargetFile As String, ByVal TestFile As String) As Boolean

		For Each p As PathParam In Params
			If p.GuiltyForPath(TestFile) Then
				Directory = p.Directory
				TargetFile = p.File
				Return True
			End If
		Next

		Directory = Params(Params.Count - 1).Directory
		TargetFile = Params(Params.Count - 1).File

		Return False
	End Function

	''' <summary>
	''' Same selection rule, but it returns only Path, so a match cannot be told apart from the
	''' fallback.
	''' </summary>
	Private Function GetDirByWildMatch(ByVal Params As List(Of PathParam), ByVal TestFile As String) As String

		For Each p As PathParam In Params
			If p.GuiltyForPath(TestFile) Then
				Return p.Path
			End If
		Next

		Return Params(Params.Count - 1).Path
	End Function

	Private Function IsHTMLSettingExist(ByVal Params As List(Of PathParam)) As Boolean
		For Each p As PathParam In Params
			If p.Path.IndexOf(cDef.cHTML, StringComparison.OrdinalIgnoreCase) > -1 Then
				Return True
			End If
		Next
		Return False
	End Function

	Private Sub Working(ByVal Message As String)
		WorkingDo(Message)
	End Sub

	Private Sub EjectSelfHandled(ByVal Drive As String, ByVal State As RenraRia.Hardware.DriveController.ActiveMessage)
		' Ejecting is skipped entirely when _DoEject is False.
		If _DoEject = False Then Exit Sub

		Dim p As New EjectParam With {
						.Drive = Drive,
						.State = State
							 }

		' The blocking eject runs on its own thread with the application's culture. This thread
		' pumps messages every 10 ms until it ends, which keeps the form responsive.
		Dim thr As New Thread(AddressOf EjectSelfHandledDo)
		With thr
			.CurrentCulture = My.Application.Culture
			.Priority = ThreadPriority.Highest
			.Start(p)
		End With

		While thr.IsAlive
			Application.DoEvents()
			Thread.Sleep(10)
		End While

	End Sub

	Private Sub EjectSelfHandledDo(ByVal Param As Object)
		Dim p As EjectParam = DirectCast(Param, EjectParam)
		' Retries until Eject succeeds. Each failure shows a Retry/Cancel popup with Cancel as the
		' default, and Cancel ends the attempts.
		Do Until DriveController.Eject(p.Drive, p.State)
			Dim defres As eButton = Message.ShowPopup(20F, String.Format(_Resources(11), p.Drive), String.Format(_Resources(10), p.Drive), eIcon.Question, eButton.RetryCancel, eButton.Cancel, _Resources(12))
			Select Case defres
				Case eButton.Cancel
					Exit Sub
				Case eButton.Retry
					'Do nothing
			End Select
		Loop
	End Sub

#End Region

End Class
