' Text-editing helpers for TextBox contents: inserting at the caret and finding word boundaries,
' where words are separated by the characters in WordSeparator.
Namespace RenraRia.Dialog.Routinen
Public Class Textbox
    Public Shared WordSeparator As String = (Chr(32) & Chr(160))
    Public Shared Sub InsertValue(ByVal ctl As System.Windows.Forms.TextBox, ByVal value As String)
        Dim tmpSelStart As Integer = ctl.SelectionStart
        Dim lenSel As Integer = ctl.SelectionLength
        Dim text As String = ctl.Text
        Select Case text
            Case ""
                text = ""
        End Select
        ' Replaces the selection with value and places the caret after it: "abcdef" with
        ' SelectionStart 2, length 2 and value "XY" becomes "abXYef", caret at 4.
        ctl.Text = Left(text, tmpSelStart) & value & Mid(text, tmpSelStart + 1 + lenSel)
        ctl.SelectionStart = tmpSelStart + value.Length
        ctl.SelectionLength = 0
    End Sub
    ''' <summary>
    ''' Steps left over separators into a word, then left to the separator before it, and returns
    ''' the index after that. With look_left_for_beginning it continues to the previous word's last
    ''' letter. For "ab  cd" and start 5 the result is 4, or 2 with the flag. It returns 0 when no
    ''' separator or earlier word exists.
    ''' </summary>
    Public Shared Function FindWordStart(ByVal v As String, ByVal start As Integer, _
                                    Optional ByVal look_left_for_beginning As Boolean = False) As Integer
        If String.IsNullOrEmpty(v) Then Return 0
        If start = -1 Then start = 0
        If start >= v.Length Then start = v.Length - 1
        Dim insp As Boolean = False
        For i As Integer = start To 0 Step -1
            If Not WordSeparator.Contains(v.Chars(i)) Then
                start = i
                Exit For
            End If
        Next
        For i As Integer = start To 0 Step -1
            If WordSeparator.Contains(v.Chars(i)) Then
                start = i
                insp = True
                Exit For
            End If
        Next
        If insp Then
            If look_left_for_beginning Then
                insp = False
                For i As Integer = start To 0 Step -1
                    If Not WordSeparator.Contains(v.Chars(i)) Then
                        start = i
                        insp = True
                        Exit For
                    End If
                Next
            End If
        End If
        If insp Then Return start + 1
        Return 0
    End Function
    ''' <summary>
    ''' Mirror of FindWordStart to the right: it returns the index of the separator ending the word,
    ''' or with go_further the next word's start. For "ab  cd" and start 0 that is 2, or 4 with the
    ''' flag. A start past the end, or no further separator or word, gives v.Length.
    ''' </summary>
    Public Shared Function FindWordEnd(ByVal v As String, ByVal start As Integer, _
                                    Optional ByVal go_further As Boolean = False) As Integer
        If String.IsNullOrEmpty(v) Then Return 0
        If start = -1 Then start = 0
        Dim insp As Boolean = False
        For i As Integer = start To v.Length - 1
            If Not WordSeparator.Contains(v.Chars(i)) Then
                start = i
                Exit For
            End If
        Next
        For i As Integer = start To v.Length - 1
            If WordSeparator.Contains(v.Chars(i)) Then
                insp = True
                start = i
                Exit For
            End If
        Next
        If insp Then
            If go_further Then
                insp = False
                For i As Integer = start To v.Length - 1
                    If Not WordSeparator.Contains(v.Chars(i)) Then
                        insp = True
                        start = i
                        Exit For
                    End If
                Next
            End If
        End If
        If insp Then Return start
        Return v.Length
    End Function
End Class
End Namespace
