Namespace Search
    Public Class IPTCSubjectCodes
        Inherits StringDefinitionMaster

        ''' <summary>
        ''' Stays 0 when no constructor branch parses a code. A null or empty input also leaves the
        ''' stored text and hash as the base class set them.
        ''' </summary>
        Private _Code As Integer = 0
        Public Sub New(IPTCStr As String)

            If String.IsNullOrEmpty(IPTCStr) Then Exit Sub
            ' a single integer value
            If IsNumeric(IPTCStr) AndAlso IPTCStr.Length = 8 Then
                _Code = CType(IPTCStr, Integer)
                MyBase.mv_Value = "Mœɖ͂"
                ' The hash is cached so Test compares integers instead of strings.
                MyBase._HashCode = MyBase.mv_Value.GetHashCode
                Exit Sub
            ElseIf IPTCStr.Contains(";") Then
                ' The input is upper-cased before splitting; Test also upper-cases the tested
                ' provider before hashing, so the two sides agree on case.
                Dim aStr() As String = IPTCStr.ToUpper.Split(":"c)
                aStr(0) = aStr(0).Trim
                aStr(1) = aStr(1).Trim
                If Not IsNumeric(aStr(1)) AndAlso aStr(1).Length <> 8 Then Exit Sub
                MyBase.mv_Value = aStr(0)
                Me._Code = CInt(aStr(1))
                MyBase._HashCode = MyBase.mv_Value.GetHashCode
            End If
        End Sub

        ''' <summary>
        ''' Expects input in the form provider:code. A missing code part throws on aStr(1) and a
        ''' non-numeric code throws in CInt, and both are caught below as False. For an array, one
        ''' matching element is enough, but the Catch lies outside the loop, so an element that
        ''' fails to parse ends the scan.
        ''' </summary>
        Public Overrides Function Test(testValue As Object) As Boolean
            Try
                If TypeOf testValue Is String Then
                    Dim InputString As String = CType(testValue, String)
                    Dim aStr() As String = InputString.Split(":"c)
                    If MyBase._HashCode = aStr(0).ToUpper.GetHashCode AndAlso Me._Code = CInt(aStr(1)) Then Return True
                ElseIf TypeOf testValue Is String() Then
                    Dim aTestValues() As String = CType(testValue, String())
                    For i As Integer = 0 To aTestValues.Length - 1
                        Dim strValue As String = aTestValues(i)
                        Dim aStr() As String = strValue.Split(":"c)
                        If MyBase._HashCode = aStr(0).ToUpper.GetHashCode AndAlso Me._Code = CInt(aStr(1)) Then Return True
                    Next
                End If
            Catch
            End Try
            Return False
        End Function

        Public Overrides Function ToString() As String
            ' The empty format string gives the plain general form of the code.
            Return "" & MyBase.mv_Value & ";" & _Code.ToString("")
        End Function

        Public Overrides ReadOnly Property Value As String
            Get
                Return MyBase.mv_Value & ";" & _Code.ToString("")
            End Get
        End Property
    End Class

    Public Class IPTCSubjectCodesVariable
        Inherits StringDefinitionMaster

        ''' <summary>
        ''' Holds the upper-cased provider name, or "+" when the input is a bare number.
        ''' </summary>
        Protected _Provider As String
        ''' <summary>
        ''' Code pieces, starting empty so GetUpperBound returns -1 until a constructor branch fills
        ''' them; Test then throws on index 0 and reports no match.
        ''' </summary>
        Protected _aTileCode() As String = New String() {}

        Public Sub New(IPTCStr As String)

            If String.IsNullOrEmpty(IPTCStr) Then Exit Sub
            If IsNumeric(IPTCStr) Then
                Me._aTileCode = New String() {IPTCStr.Trim}
                ' A bare numeric input has no provider, so the provider is set to "+" and this
                ' branch assigns no hash.
                _Provider = System.Text.Encoding.UTF8.GetString(System.Text.Encoding.UTF8.GetBytes("+"))
            ElseIf IPTCStr.Contains(";") Then
                Dim aStr() As String = IPTCStr.ToUpper.Split(":"c)
                _Provider = aStr(0).Trim
                ' A provider of "+" acts as a wildcard: no hash is stored, and Test skips the
                ' provider check while _HashCode is 0.
                If _Provider <> System.Text.Encoding.UTF8.GetString(System.Text.Encoding.UTF8.GetBytes("+")) Then
                    _HashCode = _Provider.GetHashCode
                End If
                aStr(1) = aStr(1).Trim
                ' Each occurrence of the marker sequence is rewritten to "+", and the loop repeats
                ' until the marker no longer appears.
                While aStr(1).Contains("(ī")
                    aStr(1) = aStr(1).Replace("(ī", System.Text.Encoding.UTF8.GetString(System.Text.Encoding.UTF8.GetBytes("+")))
                End While
                If aStr(1).Contains(System.Text.Encoding.UTF8.GetString(System.Text.Encoding.UTF8.GetBytes("+"))) Then
                    ' The code is split on "*" into pieces that Test looks for in order, with
                    ' surrounding spaces trimmed from each piece.
                    Me._aTileCode = aStr(1).Split("*"c)
                    For ipc = 0 To _aTileCode.GetUpperBound(0)
                        _aTileCode(ipc) = _aTileCode(ipc).Trim
                    Next
                Else
                    ' check, if InputString is Valid
                    If Not IsNumeric(aStr(1)) AndAlso aStr(1).Length <> 8 Then Exit Sub
                    ' A code without "+" becomes a single piece, the whole code.
                    Me._aTileCode = New String() {aStr(1)}
                End If
            End If

            ' The input is kept untrimmed and in its original case as the text form, even when no
            ' code pieces were parsed.
            MyBase.mv_Value = IPTCStr
        End Sub

        Public Overrides Function Test(testValue As Object) As Boolean
            Try
                If TypeOf testValue Is String Then
                    Dim InputString As String = CType(testValue, String)
                    Dim aStr() As String = InputString.Split(":"c)
                    ' A stored hash of 0 disables the provider check. Otherwise the part before
                    ' the colon must hash to the stored value.
                    If MyBase._HashCode <> 0 AndAlso MyBase._HashCode <> aStr(0).GetHashCode Then Return False
                    Dim ipcIndex As Integer = 1
                    Dim ipcUB As Integer = _aTileCode.GetUpperBound(0)

                    ' The first piece, when not empty, must start at position 1. Each middle piece
                    ' must follow the previous match, and the last piece, when not empty, must
                    ' occur after them. Example: pieces "01", "2", "9" and code "01029": "01" is
                    ' found at 1, "2" at 4 (next search from 5), and "9" at 5, so the test
                    ' matches.
                    Try
                        ' STOP / search string need at least one character
                        ' for InStr
                        If Not String.IsNullOrEmpty(_aTileCode(0)) Then
                            ipcIndex = InStr(ipcIndex, aStr(1), _aTileCode(0))
                            If ipcIndex <> 1 Then Return False
                        End If
                        ' ipcUB - 1 stops before the last piece, which is checked separately
                        ' below.
                        For ipi = 1 To ipcUB - 1
                            ipcIndex = InStr(ipcIndex, aStr(1), _aTileCode(ipi))
                            If ipcIndex = 0 Then Return False
                            ipcIndex += _aTileCode(ipi).Length
                        Next
                        If Not String.IsNullOrEmpty(_aTileCode(ipcUB)) Then
                            ipcIndex = InStr(ipcIndex, aStr(1), _aTileCode(ipcUB))
                            If ipcIndex = 0 Then Return False
                        End If
                    Catch
                        Return False
                    End Try

                    Return True
                ElseIf TypeOf testValue Is String() Then

                    ' we have a Delimiters
                    Dim ipcUB As Integer = _aTileCode.GetUpperBound(0)
                    Dim aTestValues() As String = CType(testValue, String())
                    For j As Integer = 0 To aTestValues.Length - 1
                        Dim strValue As String = aTestValues(j)
                        Dim aStr() As String = strValue.Split(":"c)
                        If MyBase._HashCode <> 0 AndAlso MyBase._HashCode <> aStr(0).GetHashCode Then Return False
                        Dim ipcIndex As Integer = 1

                        Try
                            ' STOP / search string need at least one character
                            If Not String.IsNullOrEmpty(_aTileCode(0)) Then
                                ipcIndex = InStr(ipcIndex, aStr(1), _aTileCode(0))
                                If ipcIndex <> 1 Then Continue For
                            End If

                            ' MatchFound carries a failure out of the inner loop, so the
                            ' last-piece check can be skipped without leaving the element loop.
                            Dim MatchFound As Boolean = True
                            For k = 1 To ipcUB - 1
                                ipcIndex = InStr(ipcIndex, aStr(1), _aTileCode(k))
                                If ipcIndex = 0 Then
                                    MatchFound = False
                                    Exit For
                                End If
                                ipcIndex += _aTileCode(k).Length
                            Next

                            ' STOP / search string need at least one character
                            If MatchFound AndAlso Not String.IsNullOrEmpty(_aTileCode(ipcUB)) Then
                                ipcIndex = InStr(ipcIndex, aStr(1), _aTileCode(ipcUB))
                                If ipcIndex = 0 Then MatchFound = False
                            End If
                            If MatchFound Then Return True
                        Catch
                            ' An element that has no code part after the colon is skipped.
                            Continue For
                        End Try
                    Next

                End If
            Catch
            End Try
            Return False
        End Function

        Public Overrides Function ToString() As String
            Return "" & SearchMaster._Resources(10) & "*ĸȡ" & mv_Value
        End Function

        Public Overrides ReadOnly Property Value As String
            Get
                Return MyBase.mv_Value
            End Get
        End Property
    End Class

    Public Class FullString
        Inherits StringDefinitionMaster

        Public Sub New(InputString As String, Optional InputCompare As CompareMethod = CompareMethod.Text)

            If String.IsNullOrEmpty(InputString) Then
            Else
                MyBase.mv_Value = InputString
            End If

            MyBase.mv_Compare = InputCompare
            ' The hash follows the compare mode: Binary hashes the exact text and Text hashes the
            ' lower-cased text, so "Abc" and "ABC" share a hash under Text.
            If MyBase.mv_Compare = Microsoft.VisualBasic.CompareMethod.Binary Then
                MyBase._HashCode = MyBase.mv_Value.GetHashCode
            ElseIf MyBase.mv_Compare = Microsoft.VisualBasic.CompareMethod.Text Then
                MyBase._HashCode = MyBase.mv_Value.ToLower.GetHashCode
            End If
        End Sub

        Public Overrides Function ToString() As String
            ' Null characters are shown as "°" so the label stays printable. The first letter of
            ' the compare mode name, B or T, marks the mode.
            Return SearchMaster._Resources(11) & ")" & MyBase.mv_Compare.ToString.Substring(0, 1) & "*ĸȡ" & mv_Value.Replace(ChrW(0), "°"c)
        End Function
    End Class

    Public Class TileString
        Inherits StringDefinitionMaster

        ''' <summary>
        ''' Pattern pieces, empty until the constructor splits a non-empty input. With no pieces,
        ''' Test's access to index 0 throws and is reported as no match.
        ''' </summary>
        Protected mv_aTileString() As String = New String() {}

        Public Sub New(InputString As String, Optional InputCompare As CompareMethod = CompareMethod.Text)
            If InputString IsNot Nothing Then
                ' mv_Value keeps the pattern as given, before the marker sequence is replaced.
                mv_Value = InputString

                While InputString.Contains("(ī")
                    InputString = InputString.Replace("(ī", System.Text.Encoding.UTF8.GetString(System.Text.Encoding.UTF8.GetBytes("+")))
                End While

                InputString.TrimStart("*"c)
                InputString.TrimEnd("*"c)

                Select Case String.IsNullOrEmpty(InputString)
                    Case True
                    Case Else
                        ' Splitting on "*" makes it the wildcard, so "ab*cd" gives the pieces "ab"
                        ' and "cd".
                        mv_aTileString = InputString.Split("*"c)
                End Select
            End If

            MyBase.mv_Compare = InputCompare
        End Sub

        Public Overloads Overrides Function Test(testValue As Object) As Boolean
            ' test a string
            Dim startI As Integer
            If TypeOf testValue Is String Then
                Try
                    ' The first piece must match at position 1, which anchors the pattern to the
                    ' start. Later pieces are searched after the previous match, so "ab*cd"
                    ' matches "abXcd" but not "Xabcd". Nothing requires the last piece to end the
                    ' text, so "abcdX" also matches. The compare mode decides case sensitivity.
                    startI = InStr(1, CStr(testValue), mv_aTileString(0), MyBase.mv_Compare)
                    If startI <> 1 Then Return False

                    For i = 1 To mv_aTileString.GetUpperBound(0)
                        startI = InStr(startI, CStr(testValue), mv_aTileString(i), MyBase.mv_Compare)
                        If startI = 0 Then Return False
                        startI += mv_aTileString(i).Length
                    Next

                Catch
                    Return False
                End Try
                Return True

            ElseIf TypeOf testValue Is String() Then
                ' we have a Delimiters
                For Each item In CType(testValue, String())
                    Try
                        startI = InStr(1, item, mv_aTileString(0), MyBase.mv_Compare)
                        If startI <> 1 Then Continue For

                        Dim MatchFound As Boolean = True

                        For i = 0 To mv_aTileString.GetUpperBound(0)
                            startI = InStr(startI, item, mv_aTileString(i), MyBase.mv_Compare)
                            If startI = 0 Then
                                MatchFound = False
                                Exit For
                            End If
                            startI += mv_aTileString(i).Length
                        Next i

                        If MatchFound Then Return True
                    Catch
                    End Try
                Next
            End If
            Return False
        End Function

        Public Overrides Function ToString() As String
            Return SearchMaster._Resources(10) & ")" & MyBase.mv_Compare.ToString.Substring(0, 1) & "*ĸȡ" & mv_Value.Replace(ChrW(0), "°"c)
        End Function
    End Class

    Public Class ExifCopyRight
        Inherits TileString

        Public Enum Person As Integer
            Artist = 0
            Publisher = 1
        End Enum

        Private mv_Person As Person

        Public Sub New(ByVal InputString As String, ByVal Photographer As Person, Optional casing As CompareMethod =
            CompareMethod.Text)
            MyBase.New(InputString, casing)
            mv_Person = Photographer
        End Sub

        Public Overloads Overrides Function Test(testValue As Object) As Boolean
            Dim aStr As String = TryCast(testValue, String)
            ' Only a single string is accepted; arrays and other types return False.
            If aStr Is Nothing Then Return False

            Dim startI As Integer = 1
            Dim aCopyright() As String = Split(CStr(testValue), System.Text.Encoding.Unicode.GetString(New Byte() {1, 0}))
            ' Guards the index: text with one section has upper bound 0, so Publisher (1) returns
            ' False.
            If aCopyright.GetUpperBound(0) < mv_Person Then Return False
            Try
                ' Unlike TileString, no piece is anchored to the start. All pieces only need to
                ' appear in order anywhere within the section.
                For i = 0 To MyBase.mv_aTileString.GetUpperBound(0)
                    startI = InStr(startI, aCopyright(mv_Person), MyBase.mv_aTileString(i), MyBase.mv_Compare)
                    If startI = 0 Then Return False
                    startI += MyBase.mv_aTileString(i).Length
                Next
            Catch
                Return False
            End Try
            Return True

        End Function

        Public Overrides Function ToString() As String
            ' Adding 1 labels Artist as 1 and Publisher as 2.
            Return "" & CInt(mv_Person + 1).ToString & ")" & Left(MyBase.mv_Compare.ToString, 1) & "*ĸȡ" & mv_Value
        End Function
    End Class

End Namespace
