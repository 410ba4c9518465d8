' Builds one display string for a contact name from its separate parts, and defines name-part
' types that sort by an order number. JoinDisplayName splits the titles into two groups by
' matching a fixed label set. It then appends tokens to a list in an order chosen by the display
' format, joins them with "!", runs a chain of substring replacements and trims the ends. The
' NamePart subclasses each hold a text value and an order number that their constructors take from
' the display format. NamePart.Join sorts parts by that number and concatenates their text, and it
' shares no state with JoinDisplayName.
Namespace RenraRia.Data.Address.VCard.Definition

    ''' <summary>
    ''' Holds shared helpers and nested part types only; nothing here keeps instance state.
    ''' </summary>
    Public Class NameConvention

        ''' <summary>
        ''' Empty or Nothing values for FirstName, LastName, Suffix and Organization are skipped
        ''' rather than emitted as blank tokens. The result depends on the format alone; NickName or
        ''' an unlisted format yields an empty string.
        ''' </summary>
        Public Shared Function JoinDisplayName(Type As eDisplayFormat, FirstName As String, LastName As String, AdditionalNames As IEnumerable(Of String), Titles As IEnumerable(Of String), Suffix As String, Optional Organization As String = Nothing) As String

            ' titles_01 collects titles matching the fixed label list, which the first-name
            ' formats place before the first name; titles_02 collects every other title, placed
            ' after the first name and followed by a separate "," token.
            Dim titles_01 = New List(Of String)
            Dim titles_02 = New List(Of String)

            If Titles IsNot Nothing Then
                For Each Title As String In Titles
                    ' Matching lowercases the title and trims spaces and tabs, but the untouched
                    ' original string is what gets stored. A Nothing entry in Titles throws here,
                    ' because ToLower is called on it.
                    Select Case Title.ToLower.Trim({" "c, ControlChars.Tab})
                        Case "gŰȯ", "fų", "uŶɬͤЯ", "tűɭͧ", "iŦɦ̯", "nŧɥ", "`Ŧɬ͵", "", "", "", "jŢ"
                            titles_01.Add(Title)
                        Case Else
                            titles_02.Add(Title)
                    End Select
                Next
            End If

            Dim names = New List(Of String)

            ' Replacing Nothing with an empty array lets the AddRange calls in the additional-name
            ' formats run without throwing.
            If AdditionalNames Is Nothing Then AdditionalNames = New String() {}
            If Titles Is Nothing Then Titles = New String() {}


            ' Each branch only appends tokens; separators come later from the join, so adding or
            ' moving a token changes where the "!" delimiters fall.
            Select Case Type
                Case eDisplayFormat.FirstNameLastName
                    names.AddRange(titles_01.ToArray())
                    If Not String.IsNullOrEmpty(FirstName) Then
                        names.Add(FirstName)
                    End If
                    names.AddRange(titles_02.ToArray())
                    ' The "," token appears only when titles_02 is non-empty, between those titles
                    ' and the last name. Example: FirstName "Ann", LastName "Lee", no titles, no
                    ' suffix gives {"Ann","Lee"}, which joins to "Ann!Lee".
                    If (titles_02.Count > 0) Then
                        names.Add(",")
                    End If
                    If Not String.IsNullOrEmpty(LastName) Then
                        names.Add(LastName)
                    End If
                    If Not String.IsNullOrEmpty(Suffix) Then
                        names.Add(Suffix)
                    End If

                Case eDisplayFormat.FirstNameAdditionalNameLastName
                    names.AddRange(titles_01.ToArray())
                    If Not String.IsNullOrEmpty(FirstName) Then
                        names.Add(FirstName)
                    End If
                    ' Each additional name becomes its own token, directly after the first name
                    ' and before the second title group.
                    names.AddRange(AdditionalNames)
                    names.AddRange(titles_02.ToArray())
                    If (titles_02.Count > 0) Then
                        names.Add(",")
                    End If
                    If Not String.IsNullOrEmpty(LastName) Then
                        names.Add(LastName)
                    End If
                    If Not String.IsNullOrEmpty(Suffix) Then
                        names.Add(Suffix)
                    End If

                Case eDisplayFormat.FirstNameLastNameOrganization
                    names.AddRange(titles_01.ToArray())
                    If Not String.IsNullOrEmpty(FirstName) Then
                        names.Add(FirstName)
                    End If
                    names.AddRange(titles_02.ToArray())
                    If (titles_02.Count > 0) Then
                        names.Add(",")
                    End If
                    If Not String.IsNullOrEmpty(LastName) Then
                        names.Add(LastName)
                    End If
                    If Not String.IsNullOrEmpty(Suffix) Then
                        names.Add(Suffix)
                    End If
                    If Not String.IsNullOrEmpty(Organization) Then
                        ' Organization goes in as one token built by concatenation, with ")" in
                        ' front and "(" after, at the very end of the list.
                        names.Add(")" & Organization & "(")
                    End If

                Case eDisplayFormat.OrganizationLastNameFirstName
                    ' In the organization-first formats, the organization and its ")" are separate
                    ' leading tokens. The "(" at the end is added under the same condition, so all
                    ' three bracket tokens appear together or not at all.
                    If Not String.IsNullOrEmpty(Organization) Then
                        names.Add(Organization)
                        names.Add(")")
                    End If
                    ' Unlike the first-name formats, both title groups come before the last name
                    ' here.
                    names.AddRange(titles_01.ToArray())
                    names.AddRange(titles_02.ToArray())
                    If (titles_02.Count > 0) Then
                        names.Add(",")
                    End If
                    If Not String.IsNullOrEmpty(LastName) Then
                        names.Add(LastName)
                    End If
                    If Not String.IsNullOrEmpty(Suffix) Then
                        names.Add(Suffix)
                    End If
                    ' The "-" token is added unconditionally. With only LastName "Lee" set, the
                    ' list is {"Lee","-"}, which gives "Lee!-", and the final Trim does not remove
                    ' the hyphen.
                    names.Add("-")
                    If Not String.IsNullOrEmpty(FirstName) Then
                        names.Add(FirstName)
                    End If
                    If Not String.IsNullOrEmpty(Organization) Then
                        names.Add("(")
                    End If

                Case eDisplayFormat.LastNameFirstName
                    names.AddRange(titles_01.ToArray())
                    names.AddRange(titles_02.ToArray())
                    If (titles_02.Count > 0) Then
                        names.Add(",")
                    End If
                    If Not String.IsNullOrEmpty(LastName) Then
                        names.Add(LastName)
                    End If
                    If Not String.IsNullOrEmpty(Suffix) Then
                        names.Add(Suffix)
                    End If
                    names.Add("-")
                    If Not String.IsNullOrEmpty(FirstName) Then
                        names.Add(FirstName)
                    End If

                Case eDisplayFormat.LastNameFirstNameAdditionalName
                    names.AddRange(titles_01.ToArray())
                    names.AddRange(titles_02.ToArray())
                    If (titles_02.Count > 0) Then
                        names.Add(",")
                    End If
                    If Not String.IsNullOrEmpty(LastName) Then
                        names.Add(LastName)
                    End If
                    If Not String.IsNullOrEmpty(Suffix) Then
                        names.Add(Suffix)
                    End If
                    names.Add("-")
                    If Not String.IsNullOrEmpty(FirstName) Then
                        names.Add(FirstName)
                    End If
                    ' Additional names trail the first name as individual tokens, the reverse
                    ' position of FirstNameAdditionalNameLastName.
                    names.AddRange(AdditionalNames)

                Case eDisplayFormat.LastNameFirstNameOrganization
                    names.AddRange(titles_01.ToArray())
                    names.AddRange(titles_02.ToArray())
                    If (titles_02.Count > 0) Then
                        names.Add(",")
                    End If
                    If Not String.IsNullOrEmpty(LastName) Then
                        names.Add(LastName)
                    End If
                    If Not String.IsNullOrEmpty(Suffix) Then
                        names.Add(Suffix)
                    End If
                    names.Add("-")
                    If Not String.IsNullOrEmpty(FirstName) Then
                        names.Add(FirstName)
                    End If
                    If Not String.IsNullOrEmpty(Organization) Then
                        names.Add(")" & Organization & "(")
                    End If

                Case eDisplayFormat.OrganizationFirstNameLastName
                    If Not String.IsNullOrEmpty(Organization) Then
                        names.Add(Organization)
                        names.Add(")")
                    End If
                    names.AddRange(titles_01.ToArray())
                    If Not String.IsNullOrEmpty(FirstName) Then
                        names.Add(FirstName)
                    End If
                    names.AddRange(titles_02.ToArray())
                    If (titles_02.Count > 0) Then
                        names.Add(",")
                    End If
                    If Not String.IsNullOrEmpty(LastName) Then
                        names.Add(LastName)
                    End If
                    If Not String.IsNullOrEmpty(Suffix) Then
                        names.Add(Suffix)
                    End If
                    If Not String.IsNullOrEmpty(Organization) Then
                        names.Add("(")
                    End If

                ' Neither NickName nor any unlisted format adds tokens, so the join yields an
                ' empty string.
                Case eDisplayFormat.NickName
                Case Else

            End Select

            ' Each Replace runs on the output of the previous one, so reordering the chain can
            ' change results wherever one replacement produces text that a later one matches. Trim
            ' strips only commas and spaces. Example: FirstName "Ann" with one titles_02 entry "X"
            ' and no last name gives "Ann!X!,", which trims to "Ann!X!".
            Return String.Join("!", names.ToArray()).Replace("*ġ", ")").Replace("""Ĩ", "(").Replace("""ĭ", ":").Replace("/Ģȡ", ".ġ").Replace("/ĢȨ", "(").Replace("+Ģȭ", ")").Trim({","c, " "c})

        End Function

        ''' <summary>
        ''' Base for ordered name pieces: subclasses set _Value and _Order in their constructors,
        ''' and Join arranges parts by OrderNumber ascending.
        ''' </summary>
        <DebuggerDisplay("NamePart(_order)={_Value}")>
        Public MustInherit Class NamePart

            Protected _Value As String
            ''' <summary>
            ''' Defaults to 0, which sorts before every nonzero order a subclass assigns.
            ''' </summary>
            Protected _Order As Int32 = 0

            Public Overridable Function Text() As String

                Return _Value

            End Function

            Public Overridable Function OrderNumber() As Int32

                Return _Order

            End Function

            Public Overrides Function ToString() As String

                Return _Value

            End Function

            ''' <summary>
            ''' Sorts by OrderNumber unless AlreadySorted is True, then concatenates the parts' text
            ''' with Delimiter. A List(Of NamePart) or NamePart() argument is sorted in place, so
            ''' the caller's collection is reordered. Any other enumerable is first copied into a
            ''' new list and stays untouched. List.Sort and Array.Sort are not stable, so parts with
            ''' equal order numbers may swap.
            ''' </summary>
            Public Shared Function Join(Delimiter As String, Parts As IEnumerable(Of NamePart), Optional AlreadySorted As Boolean = False) As String

                If Parts Is Nothing Then Return ""

                If Not AlreadySorted Then

                    Dim p_List = TryCast(Parts, List(Of NamePart))
                    If p_List IsNot Nothing Then
                        p_List.Sort(Function(p1, p2)
                                        ' Both Nothing compare equal, and a Nothing part sorts
                                        ' after any real part; otherwise the lower order wins.
                                        ' Example: FirstName at 1000 and LastName at 10100 in
                                        ' FirstNameLastName put the first name first.
                                        Return If(p1 Is Nothing AndAlso p2 Is Nothing, 0,
                                                  If(p1 Is Nothing, 1,
                                                  If(p2 Is Nothing, -1,
                                                  If(p1.OrderNumber() = p2.OrderNumber(), 0,
                                                  If(p1.OrderNumber() < p2.OrderNumber(), -1, 1)))))
                                    End Function)
                    Else
                        Dim ParaArray = TryCast(Parts, NamePart())
                        If ParaArray IsNot Nothing Then
                            Array.Sort(Of NamePart)(ParaArray, Function(p1, p2)
                                                                   Return If(p1 Is Nothing AndAlso p2 Is Nothing, 0,
                                                                             If(p1 Is Nothing, 1,
                                                                             If(p2 Is Nothing, -1,
                                                                             If(p1.OrderNumber() = p2.OrderNumber(), 0,
                                                                             If(p1.OrderNumber() < p2.OrderNumber(), -1, 1)))))
                                                               End Function)
                        Else
                            ' Copying into a list gives the unknown enumerable a sortable,
                            ' indexable form without changing the source.
                            Dim l = New List(Of NamePart)
                            For Each part In Parts
                                l.Add(part)
                            Next
                            Parts = l
                            p_List = TryCast(Parts, List(Of NamePart))
                            p_List.Sort(Function(p1, p2)
                                            Return If(p1 Is Nothing AndAlso p2 Is Nothing, 0,
                                                      If(p1 Is Nothing, 1,
                                                      If(p2 Is Nothing, -1,
                                                      If(p1.OrderNumber() = p2.OrderNumber(), 0,
                                                      If(p1.OrderNumber() < p2.OrderNumber(), -1, 1)))))
                                        End Function)
                        End If
                    End If

                End If

                ' Passes the sorted Parts to the generic overload, which reads each part through
                ' ToString, so overriding Text alone does not change the output.
                Return Join(Of NamePart)(Delimiter, Parts)

            End Function

            ''' <summary>
            ''' T is not used in the body; any IEnumerable is accepted. Delimiter must not be
            ''' Nothing, because its Length is read after the loop.
            ''' </summary>
            Public Shared Function Join(Of T)(Delimiter As String, Values As IEnumerable) As String

                Dim sb = New System.Text.StringBuilder()
                Dim value As Object

                ' Concatenate non-empty array elements.
                For Each value In Values
                    ' Visual Basic string comparison treats Nothing and "" as equal, so items that
                    ' are Nothing, or whose ToString returns Nothing or "", match the first case
                    ' and are skipped without a delimiter.
                    Select Case value?.ToString
                        Case Nothing
                        Case Else
                            sb.Append(value.ToString)
                            sb.Append(Delimiter)
                    End Select
                Next

                ' Remove trailing delimiter.
                If (sb.Length() >= Delimiter.Length) Then
                    ' Every appended value is followed by one delimiter, so removing one delimiter
                    ' length drops only the last. When nothing was appended, the length check
                    ' keeps the builder empty.
                    sb.Length -= Delimiter.Length
                End If

                Return sb.ToString()

            End Function

        End Class

        ''' <summary>
        ''' Order 10000 in the last-name-first formats puts the first name after LastName (900);
        ''' 1000 elsewhere puts it before LastName (10100).
        ''' </summary>
        Public Class FirstName
            Inherits NamePart

            Public Sub New(Value As String, Type As eDisplayFormat)

                _Value = Value

                Select Case Type
                    Case eDisplayFormat.LastNameFirstName, eDisplayFormat.LastNameFirstNameAdditionalName, eDisplayFormat.OrganizationLastNameFirstName, eDisplayFormat.LastNameFirstNameOrganization
                        _Order = 10000
                    Case eDisplayFormat.FirstNameLastName, eDisplayFormat.FirstNameAdditionalNameLastName
                        _Order = 1000
                    Case Else
                        _Order = 1000
                End Select

            End Sub

        End Class

        ''' <summary>
        ''' Mirrors FirstName: 900 puts the last name first in the last-name-first formats, and
        ''' 10100 puts it after the first name and additional names in all other formats.
        ''' </summary>
        Public Class LastName
            Inherits NamePart

            Public Sub New(Value As String, Type As eDisplayFormat)

                _Value = Value

                Select Case Type
                    Case eDisplayFormat.LastNameFirstName, eDisplayFormat.LastNameFirstNameAdditionalName, eDisplayFormat.OrganizationLastNameFirstName, eDisplayFormat.LastNameFirstNameOrganization
                        _Order = 900
                    Case eDisplayFormat.FirstNameLastName, eDisplayFormat.FirstNameAdditionalNameLastName
                        _Order = 10100
                    Case Else
                        _Order = 10100
                End Select

            End Sub

        End Class

        ''' <summary>
        ''' 10001 or 1001 sits one above FirstName's value for the same format, so additional names
        ''' sort directly after the first name.
        ''' </summary>
        Public Class AdditionalNames
            Inherits NamePart

            Public Sub New(Value As String, Type As eDisplayFormat)

                _Value = Value

                Select Case Type
                    Case eDisplayFormat.LastNameFirstName, eDisplayFormat.LastNameFirstNameAdditionalName, eDisplayFormat.OrganizationLastNameFirstName, eDisplayFormat.LastNameFirstNameOrganization
                        _Order = 10001
                    Case eDisplayFormat.FirstNameLastName, eDisplayFormat.FirstNameAdditionalNameLastName
                        _Order = 1001
                    Case Else
                        _Order = 1001
                End Select

            End Sub

            Public Sub New(Value As IEnumerable(Of String), Type As eDisplayFormat)

                ' Several names collapse into one part joined by "!", the same delimiter
                ' JoinDisplayName uses. A Nothing sequence makes String.Join throw
                ' ArgumentNullException.
                _Value = String.Join("!", Value)

                Select Case Type
                    Case eDisplayFormat.LastNameFirstName, eDisplayFormat.LastNameFirstNameAdditionalName, eDisplayFormat.OrganizationLastNameFirstName, eDisplayFormat.LastNameFirstNameOrganization
                        _Order = 10001
                    Case eDisplayFormat.FirstNameLastName, eDisplayFormat.FirstNameAdditionalNameLastName
                        _Order = 1001
                    Case Else
                        _Order = 1001
                End Select

            End Sub

        End Class

        Public Class Title
            Inherits NamePart

            Public Sub New(Value As String, Type As eDisplayFormat)

                ' Lookup lowercases but does not trim, unlike the title split in JoinDisplayName.
                ' A Nothing Value throws, and any unmatched title gets order 0, sorting ahead of
                ' every listed title.
                Select Case Value.ToLower
                    Case "gŰȯ", "fų"
                        _Order = 2
                    Case "jŢ"
                        _Order = 5
                    Case "uŶɬͤЯ", "tűɭͧ"
                        _Order = 1
                    Case "iŦɦ̯", "nŧɥ"
                        _Order = 3
                    Case "`Ŧɬ͵"
                        _Order = 4
                    Case "", "", "", "fŨ"
                        _Order = 6
                    Case "oŤ"
                        _Order = 2
                    Case "l", "iŢɥ̯", "nţɦ"
                        _Order = 2
                    ' These titles follow the last name in the last-name-first formats (990
                    ' against 900), but fall between the additional names (1001) and the last name
                    ' (10100) in the other formats.
                    Case "gťɱͭѯ", "cűɣͧ", "", "nǲɭͫѦ", "", "", "aŷˠͥѫկ", "", "", ""
                        Select Case Type
                            Case eDisplayFormat.LastNameFirstName, eDisplayFormat.LastNameFirstNameAdditionalName, eDisplayFormat.OrganizationLastNameFirstName, eDisplayFormat.LastNameFirstNameOrganization
                                _Order = 990
                            Case eDisplayFormat.FirstNameLastName, eDisplayFormat.FirstNameAdditionalNameLastName
                                _Order = 9990
                            Case Else
                                _Order = 9990
                        End Select
                    ' 995 or 9995 places these just after the 990 or 9990 group, keeping the same
                    ' position relative to the first and last names.
                    Case "tį", "w", ",", "uţɯ"
                        Select Case Type
                            Case eDisplayFormat.LastNameFirstName, eDisplayFormat.LastNameFirstNameAdditionalName, eDisplayFormat.OrganizationLastNameFirstName, eDisplayFormat.LastNameFirstNameOrganization
                                _Order = 995
                            Case eDisplayFormat.FirstNameLastName, eDisplayFormat.FirstNameAdditionalNameLastName
                                _Order = 9995
                            Case Else
                                _Order = 9995
                        End Select
                    Case Else
                        Me._Order = 0
                End Select

                ' The value is stored exactly as passed, so the case-insensitive lookup above does
                ' not change the displayed text.
                _Value = Value

            End Sub

        End Class

        Public Class Suffix
            Inherits NamePart

            Public Sub New(Value As String, Type As eDisplayFormat)

                ' The smallest order any branch here assigns is 50000, above every FirstName,
                ' LastName, AdditionalNames and Title order, so suffixes sort last. Unmatched
                ' values take 55000, and a Nothing Value throws on ToLower.
                Select Case Value.ToLower
                    Case "iŰȯ", "hų"
                        _Order = 50000
                    Case "wŦɬ̯", "pŧɯ"
                        _Order = 50000
                    Case "nŦɣ", "nŦɲ", "nŦɭ"
                        _Order = 60000
                    Case "eĭɦ̯", "dĪȣͦЯ"
                        _Order = 100000

                    Case "", "gĪɰ͡Я"
                        _Order = 55000
                    Case "gĪȣͣЯ", "fĭɣ̯"
                        _Order = 55000
                    Case "dīȤͦѦԯ", "gĪɦͦЯ"
                        _Order = 55000
                    Case "", "dīɡͭѥԯ"
                        _Order = 55000
                    Case "aŠɠ"
                        _Order = 55000
                    Case "", "hĪɰ͡Я", "nűɢ"
                        _Order = 55000
                    Case "", "kīɶͦѱԯ"
                        _Order = 55000
                    Case "nŲɩ"
                        _Order = 55000
                    Case "hĪȣͣЯ", "iĭɣ̯", "oŠ"
                        _Order = 55000
                    Case "kīȤͦѦԯ", "hĪɦͦЯ"
                        _Order = 55000
                    Case "", "kīɡͭѥԯ"
                        _Order = 55000
                    Case "", ""
                        _Order = 55000
                    Case "", "kīɦ̭ѣԯ", "nŠɠ"
                        Me._Order = 55000
                    Case Else
                        _Order = 55000
                End Select

                _Value = Value

            End Sub

        End Class

    End Class

End Namespace
