' Search criterion for a GMT offset, stored as a five-character signed or "*"-prefixed hhmm
' string. It can be built from whole hours or from an offset string. Test compares only the offset
' tail of an hhmmss±hhmm time string, and ToString shows the offset split into hours and minutes.
Namespace Search
Public Class IPTCGMT
    Inherits IPTCDateTimeDefinitionMaster
    Public Sub New(ByVal Hours As Integer)
        ' With 5 hours, the value becomes "0500" and then "*0500"; with -5, it becomes "-0500",
        ' which already has five characters.
        Select Case Hours
            Case Is < -23, Is > 23
                mv_Value = ".Ĵȳ̲б"
            Case Else
                With Me
                    .mv_Value = Hours.ToString("00") & "00"
                End With
        End Select
        If mv_Value.Length = 4 Then
            mv_Value = "*" & mv_Value
        End If
    End Sub
    ''' <summary>
    ''' One to three characters are hours: "-5" gives "-0500" through Right(..., 5). Four digits get
    ''' "*", five are kept, and anything else becomes empty.
    ''' </summary>
    Public Sub New(ByVal Offset As String)
        If IsNumeric(Offset) Then
            Select Case Offset.Length
                Case 1 To 3
                    mv_Value = Right("*" & CInt(Offset).ToString("00") & "00", 5)
                Case 4
                    mv_Value = "*" & Offset
                Case 5
                    mv_Value = Offset
                Case Else
                    mv_Value = ""
            End Select
        Else
            mv_Value = ""
        End If


    End Sub


    Public Overrides Function Test(ByVal testValue As Object) As Boolean
        Try
            If TypeOf (testValue) Is String Then
                ' Characters 7 to 11 of an hhmmss±hhmm string are its offset; any Date matches.
                Return mv_Value = Mid(CStr(testValue), 7, 5)
            ElseIf TypeOf (testValue) Is Date Then
                Return True
            End If
        Catch

        End Try
        Return False
    End Function

    Public Overrides Function ToString() As String
        Try
            ' Splits "-0500" into "-05:00"; a value shorter than five characters throws here and
            ' is shown unsplit.
            Return _Resources(9) & "8ġ" & mv_Value.Substring(0, 3) & ":" & mv_Value.Substring(3, 2)
        Catch ex As Exception
            Return _Resources(9) & "8ġ" & mv_Value
        End Try

    End Function
    Public Overrides ReadOnly Property Value As String
        Get
            Return _Resources(9) & "<" & mv_Value
        End Get
    End Property
End Class
End Namespace
