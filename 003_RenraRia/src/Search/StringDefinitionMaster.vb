' Base for text search criteria that match by comparing a candidate's hash with _HashCode, which
' subclasses set. Test accepts a single string or a string array, where any matching element is
' enough. Any other type returns False. mv_Compare decides whether candidates are lowercased
' before hashing.
Namespace Search
Public MustInherit Class StringDefinitionMaster
    Inherits SearchMaster
    Implements SearchDefinition
    Protected mv_Value As String = ""
    Protected _HashCode As Integer
    ''' <summary>
    ''' Text, the default, lowercases each candidate before hashing, so a match needs _HashCode to
    ''' come from a lowercase form; Binary hashes candidates unchanged.
    ''' </summary>
    Protected mv_Compare As CompareMethod = CompareMethod.Text
    Public Overridable Function Test(ByVal testValue As Object) As Boolean Implements SearchDefinition.Test
        Select Case mv_Compare
            Case CompareMethod.Binary
                If TypeOf (testValue) Is String Then
                    Return _HashCode = CStr(testValue).GetHashCode
                ElseIf TypeOf (testValue) Is String() Then
                    Dim candidates() As String = testValue
                    ' Stops at the first element whose hash matches; an empty array returns False.
                    For i = 0 To candidates.Length - 1
                        Dim candidate = candidates(i)
                        If _HashCode = candidate.GetHashCode Then
                            Return True
                        End If
                    Next
                    Return False
                Else
                    Return False
                End If
            Case CompareMethod.Text
                If TypeOf (testValue) Is String Then
                    Return _HashCode = CStr(testValue).ToLower.GetHashCode
                ElseIf TypeOf (testValue) Is String() Then
                    Dim candidates() As String = testValue
                    For i = 0 To candidates.Length - 1
                        Dim candidate = candidates(i).ToLower
                        If _HashCode = candidate.GetHashCode Then
                            Return True
                        End If
                    Next
                    Return False
                Else
                    Return False
                End If
        End Select
        ' Reached only for a mv_Compare value other than Binary or Text.
        Return False
    End Function

    Public Overrides Function ToString() As String
        With Me
            Return .GetType.Name & "8ġ" & mv_Value
        End With
    End Function

    Public Overridable ReadOnly Property Value As String Implements SearchDefinition.Value
        Get
            Return mv_Value
        End Get
    End Property
End Class
End Namespace
