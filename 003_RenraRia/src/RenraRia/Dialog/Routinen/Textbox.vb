' Text box helpers: InsertValue replaces the selection, and FindWordStart and FindWordEnd find
' word boundaries around a character index. Only space and no-break space, listed in
' WordSeparator, count as separators.
Namespace RenraRia.Dialog.Routinen
	Public Class Textbox
		Public Shared WordSeparator As String = " " & Chr(&HA0)

		Public Shared Sub InsertValue(ByVal box As System.Windows.Forms.TextBox, ByVal Value As String)
			Dim selstart As Integer = box.SelectionStart
			Dim sellength As Integer = box.SelectionLength
			Dim text As String = box.Text
			If text Is Nothing Then
				text = ""
			End If

			' Left and Mid are 1-based. Text "abcdef" with a selection at 2 of length 2 and Value
			' "XY" gives "ab" & "XY" & "ef", and the caret ends up at 4.
			box.Text = Left(text, selstart) & Value & Mid(text, selstart + 1 + sellength)
			box.SelectionStart = selstart + Value.Length
			box.SelectionLength = 0
		End Sub

		Public Shared Function FindWordStart(ByVal Text As String, ByVal pos As Integer, Optional ByVal TakeSpace As Boolean = False) As Integer	 'TakeSpace: In bspw. "Dies ist ein Text" soll es möglich sein, bei pos = 9 als Postion "ist| ein" zu wählen
			If String.IsNullOrEmpty(Text) Then Return 0
			Select Case pos
				Case -1 : pos = 0
				Case Is >= Text.Length : pos = Text.Length - 1
			End Select

			Dim found As Boolean = False

			' Steps back over separators to a word character, then scans back to the separator
			' before that word. It returns the index after that separator, or 0 at the start of
			' the text. In "Dies ist ein Text", pos 14 finds the separator at 12 and gives 13.
			' With TakeSpace it moves on to "n" at 11 and gives 12.
			For x As Integer = pos To 0 Step -1
				If Not WordSeparator.Contains(Text(x)) Then
					pos = x
					Exit For
				End If
			Next

			For x As Integer = pos To 0 Step -1
				If WordSeparator.Contains(Text(x)) Then
					pos = x
					found = True
					Exit For
				End If
			Next

			If found AndAlso TakeSpace Then
				found = False

				For x As Integer = pos To 0 Step -1
					If Not WordSeparator.Contains(Text(x)) Then
						pos = x
						found = True
						Exit For
					End If
				Next
			End If

			If Not found Then Return 0

			Return pos + 1
		End Function

		Public Shared Function FindWordEnd(ByVal Text As String, ByVal pos As Integer, Optional ByVal TakeSpace As Boolean = False) As Integer
			If String.IsNullOrEmpty(Text) Then Return 0
			Select Case pos
				Case -1 : pos = 0
			End Select

			Dim found As Boolean
			Dim length As Integer = Text.Length - 1
			' Mirrors FindWordStart in the forward direction. It returns the index of the first
			' separator after the word, or with TakeSpace the start of the next word, and
			' Text.Length if none is found or pos is past the end. In "Dies ist ein Text", pos 5
			' gives 8, or 9 with TakeSpace.
			For x As Integer = pos To length
				If Not WordSeparator.Contains(Text(x)) Then
					pos = x
					Exit For
				End If
			Next

			found = False
			length = Text.Length - 1

			For x As Integer = pos To length
				If WordSeparator.Contains(Text(x)) Then
					found = True
					pos = x
					Exit For
				End If
			Next

			If found AndAlso TakeSpace Then
				found = False

				length = Text.Length - 1
				For x As Integer = pos To length
					If Not WordSeparator.Contains(Text(x)) Then
						found = True
						pos = x
						Exit For
					End If
				Next
			End If

			If Not found Then Return Text.Length

			Return pos
		End Function
	End Class
End Namespace
