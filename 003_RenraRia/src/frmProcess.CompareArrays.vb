' Case-insensitive helpers compare, trim and merge string arrays, and text lines are parsed into
' batch items. CompareStringArrays tests whether every element of one array occurs in another.
' CompareStringArrayVariables removes matching elements from the ByRef array in place.
' CompareStringArrayVariables2 appends missing ones to it. GetItemFromText chooses a batch type by
' its first character.
Partial Public Class frmProcess
    Inherits Form

#Region "Compare Arrays"

    ''' <summary>
    ''' Returns True when both arrays are empty, or when each element of arr2 has an ordinal
    ''' case-insensitive match somewhere in arr1. Example: arr1 {"a","b"}, arr2 {"B"} gives True.
    ''' </summary>
    Private Function CompareStringArrays(ByVal arr1() As String, ByVal arr2() As String) As Boolean
        If arr1 Is Nothing Then Return False
        If arr2 Is Nothing Then Return False
        If arr1.Length = 0 Then
            If arr2.Length = 0 Then
                Return True
            End If
        End If

        If arr1.Length = 0 Then
            Return False
        End If

        If arr2.Length = 0 Then
            Return False
        End If

        Dim I, J, J2, iCount As Integer

        J2 = arr2.GetUpperBound(0)

        For J = 0 To J2
            For I = 0 To arr1.Length - 1
                If String.Equals(arr1(I), arr2(J), StringComparison.OrdinalIgnoreCase) = True Then
                    iCount += 1
                    ' Duplicates in arr2 are each counted, so reaching arr2.Length means none was
                    ' missed.
                    If iCount >= arr2.Length Then
                        Return True
                    End If
                    Exit For
                End If
            Next
        Next

        If iCount < arr2.Length Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Removes from arr1 every element that matches one in arr2 and returns True only if something
    ''' was removed. An empty arr2 returns True and leaves arr1 unchanged.
    ''' </summary>
    Private Function CompareStringArrayVariables(ByRef arr1() As String, ByVal arr2() As String) As Boolean

        If arr1 Is Nothing Then
            Return False
        End If

        If arr2 Is Nothing Then
            Return False
        End If

        If arr2.Length = 0 Then
            Return True
        End If

        If arr1.Length = 0 Then
            Return False
        End If

        Dim I, J, I2, J2, K As Integer

        I2 = arr1.GetUpperBound(0)
        J2 = arr2.GetUpperBound(0)

        ' K is the write position. A kept element is copied down to K, while a matched one makes K
        ' step back so the next element overwrites it.
        For I = 0 To I2
            If I <> K Then
                arr1(K) = arr1(I)
            End If
            For J = 0 To J2
                If String.Equals(arr1(I), arr2(J), StringComparison.OrdinalIgnoreCase) = True Then
                    K = K - 1
                    Exit For
                End If
            Next
            If I < I2 Then
                K += 1
            End If
        Next

        ' Example: {"a","b","c"} without "b" ends with K=1 and becomes {"a","c"}. When every
        ' element is removed, K=-1 and the array ends up empty.
        If K < I2 Then
            ReDim Preserve arr1(K)
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Appends each arr2 element that is missing from arr1 and returns True if anything was added.
    ''' </summary>
    Private Function CompareStringArrayVariables2(ByRef arr1() As String, ByVal arr2() As String) As Boolean
        Dim arrF() As String
        Dim bMatch, bFound As Boolean
        Dim I, J As Integer

        bMatch = False
        bFound = False

        For I = 0 To arr2.GetUpperBound(0)

            bFound = False

            arrF = Filter(arr1, arr2(I), True, CompareMethod.Text)

            If arrF IsNot Nothing Then
                If arrF.Length > 0 Then
                    For J = 0 To arrF.GetUpperBound(0)
                        ' Filter keeps elements that contain the value as a substring, so equal
                        ' length is what confirms an exact case-insensitive match.
                        If arrF(J).Length = arr2(I).Length Then
                            bFound = True
                            Exit For
                        End If
                    Next
                End If
            End If

            If bFound = False Then
                ' The appended value now sits in arr1, so a later duplicate in arr2 finds it and
                ' is not added twice.
                ReDim Preserve arr1(arr1.Length)
                arr1(arr1.GetUpperBound(0)) = arr2(I)
                bMatch = True
            End If

        Next

        Return bMatch

    End Function

#End Region

End Class

#Region " Batch Classes "

Partial Public Class frmProcess

#Region " Load Value from String "

    ''' <summary>
    ''' Load batch information from a string.
    ''' </summary>
    Private Function GetItemFromText(ByVal Text As String) As Batch.BatchListItem

        Dim Parts() As String
        Dim strCode As String

        If String.IsNullOrWhiteSpace(Text) = True Then
            Return Nothing
        End If

        Parts = Text.Split("|")

        ' Only the first character of the first "|" field selects the type. The full line is still
        ' passed to Load.
        strCode = Parts(0).Substring(0, 1)   'Get the item type.

        'Select the item type and load the information.
        If strCode = "U" Then   'UpdateItems
            Dim val As New Batch.Transfer
            Return val.Load(Text)

        ElseIf strCode = "W" Then
            Dim val As New Batch.ValueSet
            Return val.Load(Text)

        ElseIf strCode = "S" Then
            Dim val As New Batch.ValueReplace
            Return val.Load(Text)

        End If

        ' Any other leading character gives Nothing, the same result as blank input.
        Return Nothing

    End Function

#End Region

End Class

#End Region
