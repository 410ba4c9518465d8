' Holds a vCard as an ordered list of line objects in _Types and also inherits the flat fields of
' Contact, keeping the two views in step. Text enters through Open or Parse, which split it into
' lines, pick a line class for each recognised key and store the raw line, then
' SynchronizeToContact copies line values into the Contact fields. In the other direction,
' FromContact or a caller fills the Contact fields and SynchronizeFromContact drops the line kinds
' it owns and rebuilds them from those fields. Raw and Raw2 refresh the version and update-time
' lines, synchronise, sort by SortWeight and join the lines, and Save and ExportV2 write that
' text. The private LineFinder supplies the match predicates used by every lookup, and Description
' with GenerateDisplayName derives a display name through a chain of fallback formats.
Imports System.IO
Imports System.Text
Imports RenraRia.Data.Address.VCard.Definition
Imports RenraRia.Data.Address.VCard
Imports RenraRia.Types

Namespace RenraRia.Data.Address.VCard
Partial Public Class Document
    Inherits Contact

    ''' <summary>
    ''' Ordered store of every parsed or generated line. All lookups, removals and output go through
    ''' this list, and its order is only normalised by the SortWeight sort in Raw and Raw2.
    ''' </summary>
    Protected _Types As New List(Of LineStructure)
    ''' <summary>
    ''' Cache of the generated display name, filled by Description when no view-name line exists.
    ''' The OnGenerateDisplayFormat setter resets it to Nothing so the next Description call
    ''' regenerates the name in the new format.
    ''' </summary>
    Protected _TemporaryDisplayName As String
    ''' <summary>
    ''' Path remembered by Open and reused by Save and ExportV2 when no name is passed.
    ''' GenerateDisplayName also derives its last-resort text from it.
    ''' </summary>
    Protected _FileName As String = Nothing
    Private _Search As String = Nothing
    ''' <summary>
    ''' Starting format for GenerateDisplayName, which walks to other formats on its own when the
    ''' lines needed by this one are missing.
    ''' </summary>
    Protected _OnGenerateDisplayFormat As Definition.eDisplayFormat = Definition.eDisplayFormat.LastNameFirstName


    ''' <summary>
    ''' Creates a new instance of a VCard document
    ''' </summary>
    ''' <remarks></remarks>
    Sub New()
    End Sub

    ''' <summary>
    ''' Creates a new instance of a VCard document from a file
    ''' </summary>
    ''' <param name="FileName">FileName as string</param>
    ''' <remarks></remarks>
    Sub New(FileName As String)
        ' The Boolean from Open is discarded, so a missing file leaves an empty document instead
        ' of raising an error.
        Open(FileName)
    End Sub

    ''' <summary>
    ''' Creates a new instance of a VCard document from bytes
    ''' </summary>
    ''' <param name="Bytes"></param>
    ''' <param name="FileName"></param>
    ''' <remarks></remarks>
    Sub New(Bytes() As Byte, Optional FileName As String = Nothing, Optional ByVal DefaultEncoding As Encoding = Nothing)
        ' As with the file constructor, the result is ignored: null or empty bytes leave _Types
        ' empty.
        Open(Bytes, FileName, DefaultEncoding)
    End Sub

    ''' <summary>
    ''' Returns False without touching any state when the file does not exist. Otherwise it
    ''' remembers the path first, so Save can write back even if Parse then fails. The text is read
    ''' with Encoding.Default, so the platform's default encoding decides how non-ASCII bytes
    ''' decode.
    ''' </summary>
    Public Function Open(FileName As String) As Boolean
        If System.IO.File.Exists(FileName) = False Then Return False
        _FileName = FileName

        Dim Temp As String = System.IO.File.ReadAllText(_FileName, System.Text.Encoding.Default)
        Return Parse(Temp)

    End Function

    ''' <summary>
    ''' _FileName is overwritten even when FileName is Nothing, so after loading from bytes without
    ''' a name, Save and ExportV2 need an explicit path or they return False.
    ''' </summary>
    Public Function Open(Bytes() As Byte, Optional FileName As String = Nothing, Optional ByVal DefaultEncoding As Encoding = Nothing) As Boolean
        If Bytes Is Nothing OrElse Bytes.Length = 0 Then Return False
        _FileName = FileName
        ' The caller's encoding wins, and Encoding.Default is used only when none is given.
        If DefaultEncoding Is Nothing Then DefaultEncoding = System.Text.Encoding.Default
        Return Parse(DefaultEncoding.GetString(Bytes))
    End Function

    Public Property OnGenerateDisplayFormat As eDisplayFormat
        Get
            Return _OnGenerateDisplayFormat
        End Get
        Set(value As eDisplayFormat)
            ' Clears the cached generated name so the new format takes effect on the next
            ' Description call rather than returning the old text.
            _TemporaryDisplayName = Nothing
            _OnGenerateDisplayFormat = value
        End Set
    End Property

    Public Property PreferredLocation As Destination = Destination.Unknown

#Region "Type"


    ''' <summary>
    ''' Default indexer by key. It returns every line whose ID equals Name as a fresh array, so
    ''' callers may remove items from _Types while looping over the result.
    ''' </summary>
    Default Public ReadOnly Property Types(Name As String) As LineStructure()
        Get
            With New LineFinder(Name)
                Return _Types.FindAll(AddressOf .Find).ToArray()
            End With
        End Get
    End Property

    ''' <summary>
    ''' Like the key indexer but also requires a matching Location. Lines that are not
    ''' VCardItemByLocation never match, whatever their key.
    ''' </summary>
    Default Public ReadOnly Property Types(Name As String, Location As Destination) As LineStructure()
        Get
            With New LineFinder(Name, Location)
                Return _Types.FindAll(AddressOf .FindWithLocation).ToArray()
            End With
        End Get
    End Property


    ''' <summary>
    ''' Returns the first line whose exact runtime type is Type, or Nothing. The Is comparison on
    ''' GetType means derived classes do not match. SynchronizeToContact relies on this overload
    ''' with DirectCast, which passes Nothing through unchanged.
    ''' </summary>
    Default Public ReadOnly Property Types(Type As Type) As LineStructure
        Get
            Return _Types.Find(Function(t As LineStructure) t.GetType Is Type)
        End Get
    End Property

    ''' <summary>
    ''' List.Remove removes the first item that Equals reports equal to Type and does nothing when
    ''' there is none.
    ''' </summary>
    Public Sub Remove(Type As LineStructure)
        _Types.Remove(Type)
    End Sub

    Public Sub RemoveAtType(Name As String)
        ' Types(Name) returns an array snapshot, so removing from _Types inside this loop does not
        ' disturb the enumeration.
        For Each tType As LineStructure In Types(Name)
            _Types.Remove(tType)
        Next
    End Sub

    Public Sub RemoveAtType(Type As Type)
        ' ToArray takes a snapshot before removal starts. Matching uses the exact runtime type,
        ' the same rule as the Type indexer.
        For Each tType As LineStructure In _Types.FindAll(Function(t As LineStructure) t.GetType Is Type).ToArray()
            _Types.Remove(tType)
        Next
    End Sub

    Public Sub RemoveAtType(Name As String, Location As Destination)
        ' Removes only lines that carry both the key and the location. Lines of that key at other
        ' locations stay.
        For Each tType As LineStructure In Types(Name, Location)
            _Types.Remove(tType)
        Next
    End Sub

    Public Sub RemoveAtType(Type As Type, Location As Destination)
        ' Matches by exact runtime type and location. Raw and the synchronisation code use this
        ' pattern to replace one location's lines without touching the other location.
        Dim Finder As New LineFinder(Type, Location)
        For Each tType As LineStructure In _Types.FindAll(AddressOf Finder.FindByTypeWithLocation).ToArray()
            _Types.Remove(tType)
        Next
    End Sub

    Public Sub Add(Type As LineStructure)
        ' Appends without any duplicate check. ReduceDuplicates is the only place in this class
        ' that collapses equal lines.
        _Types.Add(Type)
    End Sub
    Public Sub AddRange(ByVal Types As LineStructure())
        ' Appends in array order after the existing lines. Output order is still decided later by
        ' the sort in Raw and Raw2.
        _Types.AddRange(Types)
    End Sub

#End Region

    ''' <summary>
    ''' Joins each line's ToString with line breaks and no trailing break. The list must hold at
    ''' least one line, because with none the final index is -1 and the list indexer throws
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Public Function DebugText() As String
        Dim Output As New System.Text.StringBuilder
        For i = 0 To _Types.Count - 2
            Output.AppendLine(_Types(i).ToString)
        Next
        Output.Append(_Types(_Types.Count - 1).ToString)
        Return Output.ToString()
    End Function

    Public Function Parse(Text As String) As Boolean
        Dim Seperator As String
        ' Separator detection runs in priority order. Any CRLF in the text selects CRLF. Otherwise
        ' a vertical tab selects vbVerticalTab, and anything else falls back to form feed. Text
        ' whose lines end in a bare LF matches neither of the first two tests, so unless it
        ' contains form feeds it stays a single line.
        If Text.Contains(vbCrLf) Then
            Seperator = vbCrLf 'PC / DOS / Windows / OS/2
        ElseIf Text.Contains(vbVerticalTab) Then
            Seperator = vbVerticalTab
        Else
            Seperator = vbFormFeed
        End If

        'REPAIR VCARD
        Text = Text.Replace("<" & Seperator, "") 'Remove Seperator from General Key (Newsletter Emails)
        ' These replacements run before the split, so removing a separator here joins the two
        ' pieces around it into one logical line for the loop below. Each pass rescans the whole
        ' text in the order written.
        Text = Text.Replace(Seperator & "!", "") 'Remove Seperator from Binary Data (Images)
        Text = Text.Replace(">ıɅ" & Seperator, "") 'Apple Mac Address Book Information

        ' StringSplitOptions.None keeps empty entries. Blank lines then become elements that match
        ' no case below and are skipped.
        Dim Lines() As String = Text.Split({Seperator}, StringSplitOptions.None)
        Dim Index As Integer = 0

        ' Finds the opening marker line and leaves Index on the line after it. If no line matches,
        ' the For statement ends with Index one past the upper bound, so the main loop never runs
        ' and Parse returns False with nothing added.
        For Index = 0 To Lines.GetUpperBound(0)
            If Lines(Index).TrimEnd.EndsWith("", StringComparison.OrdinalIgnoreCase) Then
                ' Incrementing before Exit For is what makes the main loop start after the marker
                ' line rather than on it.
                Index += 1
                Exit For
            End If
        Next

        ' Reuses Index as the starting point, so only lines after the opening marker are read.
        For Index = Index To Lines.GetUpperBound(0)
            Dim Line As String = Lines(Index)

            ' The closing marker ends parsing and pushes the lines into the Contact fields before
            ' returning True. Text that runs out without this marker returns False at the bottom,
            ' and the lines already added stay in _Types without being synchronised.
            If Line.TrimEnd.EndsWith("", StringComparison.OrdinalIgnoreCase) Then
                SynchronizeToContact()
                Return True
            End If

            ' The key is the text before the first ':' or ';'. The count of 2 keeps the rest of
            ' the line together. For example, "X;TYPE=home:v" yields the key "X".
            Dim Type As String = Line.Split({":"c, ";"c}, 2)(0) 'Find out what type of Line we are processing
            ' A key that contains '/' is replaced by the second '.'-separated piece. Such a key
            ' with no '.' has no element 1, and the array indexer throws IndexOutOfRangeException,
            ' which Parse does not catch.
            If Type.Contains("/") Then Type = Type.Split("."c)(1)
            ' Keys are compared upper-cased against the case labels. A line with an unrecognised
            ' key matches no case and is dropped rather than stored, so Raw will not reproduce it.
            Select Case Type.ToUpper
                Case "Dŏ"
                    ' Every recognised line is stored raw, key included, through the Line property
                    ' of the matching line class. Lines are appended in input order, so duplicates
                    ' are all kept.
                    _Types.Add(New VCardLineType.ViewName With {.Line = Line})
                Case "O"
                    _Types.Add(New VCardLineType.Name With {.Line = Line})
                Case ""
                    _Types.Add(New VCardLineType.NickName With {.Line = Line})
                Case "UŌɌ͖ю"
                    _Types.Add(New VCardLineType.Photo With {.Line = Line})
                Case "FŇɃ͘"
                    _Types.Add(New VCardLineType.Birthday With {.Line = Line})
                Case "Bņɓ"
                    _Types.Add(New VCardLineType.Address With {.Line = Line})
                Case "IŅɁ͇э"
                    _Types.Add(New VCardLineType.Label With {.Line = Line})
                Case "WŇɍ"
                    _Types.Add(New VCardLineType.Telephone With {.Line = Line})
                Case "@ŉɂ͋э"
                    _Types.Add(New VCardLineType.EMail With {.Line = Line})
                Case ""
                    _Types.Add(New VCardLineType.MailClient With {.Line = Line})
                Case "Vś"
                    _Types.Add(New VCardLineType.TimeZone With {.Line = Line})
                Case "DŇɎ"
                    _Types.Add(New VCardLineType.GEO With {.Line = Line})
                Case "Qōɗ͎ф"
                    _Types.Add(New VCardLineType.JobTitle With {.Line = Line})
                Case "VŌɎ̈́"
                    _Types.Add(New VCardLineType.JobRole With {.Line = Line})
                Case "HŌɅ͎"
                    _Types.Add(New VCardLineType.Logo With {.Line = Line})
                Case "DŃɆ͌ѕ"
                    _Types.Add(New VCardLineType.Agent With {.Line = Line})
                Case "LŐɆ"
                    _Types.Add(New VCardLineType.Organization With {.Line = Line})
                Case ""
                    _Types.Add(New VCardLineType.Categories With {.Line = Line})
                Case "JŌɖ̈́"
                    _Types.Add(New VCardLineType.Note With {.Line = Line})
                Case ""
                    _Types.Add(New VCardLineType.ProgID With {.Line = Line})
                Case "QŇɗ"
                    _Types.Add(New VCardLineType.UpdateTime With {.Line = Line})
                Case ""
                    _Types.Add(New VCardLineType.Sort With {.Line = Line})
                Case "Vŋɖ͌х"
                    _Types.Add(New VCardLineType.Sound With {.Line = Line})
                Case "VŐɍ"
                    _Types.Add(New VCardLineType.Url With {.Line = Line})
                Case "VŋɅ"
                    _Types.Add(New VCardLineType.UID With {.Line = Line})
                Case ""
                    _Types.Add(New VCardLineType.Version With {.Line = Line})
                Case "Fňɂ͑ђ"
                    _Types.Add(New VCardLineType.SecurityClass With {.Line = Line})
                Case "HŇɘ"
                    _Types.Add(New VCardLineType.Key With {.Line = Line})
                Case "", ""
                    _Types.Add(New VCardLineType.Gender With {.Line = Line})
                Case "", ""
                    _Types.Add(New VCardLineType.Anniversary With {.Line = Line})
            End Select
        Next

        ' Reached only when no closing marker line was found after the opening one.
        Return False
    End Function

#Region "Reduce Duplicates"

    ''' <summary>
    ''' Keeps the first of each group of lines that Equals reports equal and removes later ones. The
    ''' inner loop runs backward so RemoveAt never shifts an index it has yet to visit, and Count is
    ''' read again on each outer pass. Example: with [A, B, A2, B2], where A equals A2 and B equals
    ''' B2, i=0 removes index 2 to give [A, B, B2], then i=1 removes index 2 to give [A, B].
    ''' </summary>
    Public Sub ReduceDuplicates()
        Dim i As Integer = 0
        Do While i < _Types.Count
            Dim Left As LineStructure = _Types(i)
            For l As Integer = _Types.Count - 1 To i + 1 Step -1
                If Left.Equals(_Types(l)) Then _Types.RemoveAt(l)
            Next
            i += 1
        Loop
    End Sub

#End Region


#Region "Raw - Save to Disk"


    ''' <summary>
    ''' Changes the document as it renders it. Any existing Version lines are replaced by a fresh
    ''' default one, the update time is replaced by the current time, the Contact fields are
    ''' refreshed from the lines, and the list is sorted. Calling it twice therefore still yields
    ''' exactly one Version line and one UpdateTime line of exact type.
    ''' </summary>
    Public Function Raw() As String
        'MINIMUM/REQUIRED ITEMS

        'VERSION
        Me.RemoveAtType(GetType(VCardLineType.Version))
        ' Inserting at position 0 only fixes the order before the sort. The SortWeight sort below
        ' still decides the final position.
        _Types.Insert(0, New VCardLineType.Version)

        'UPDATE TIME
        Me.RemoveAtType(GetType(VCardLineType.UpdateTime))
        ' The update-time line is rebuilt on every render, so two calls a moment apart produce
        ' different text.
        _Types.Add(New VCardLineType.UpdateTime With {.TimeValue = New UTCDateTime(Now, Nothing)})

        'SYNCHRONROZE TO CONTACT
        Me.SynchronizeToContact()

        'SORT LIST BEFORE OUTPUT
        _Types.Sort(AddressOf Sort)

        'COMPILE DATA
        Dim Data As New List(Of String)

        For i = 0 To _Types.Count - 1
            Dim srcLine As String = _Types(i).Line
            ' Lines whose Line text is null or empty are skipped, so they produce no blank rows in
            ' the output.
            If String.IsNullOrEmpty(srcLine) Then
                Continue For
            Else
                Data.Add(srcLine)
            End If
        Next

        ' The lines are joined with vbVerticalTab, one of the separators Parse accepts when the
        ' text contains no CRLF.
        Return "" & String.Join(vbVerticalTab, Data.ToArray()) & ""
    End Function


    ''' <summary>
    ''' Runs the same refresh, synchronise and sort steps as Raw and differs only in taking each
    ''' line's ExportLineV2 text and in the join and wrapping strings. Both functions change the
    ''' document the same way.
    ''' </summary>
    Public Function Raw2() As String
        'MINIMUM/REQUIRED ITEMS

        'VERSION
        Me.RemoveAtType(GetType(VCardLineType.Version))
        _Types.Insert(0, New VCardLineType.Version)

        'UPDATE TIME
        Me.RemoveAtType(GetType(VCardLineType.UpdateTime))
        _Types.Add(New VCardLineType.UpdateTime With {.TimeValue = New UTCDateTime(Now, Nothing)})

        'SYNCHRONROZE TO CONTACT
        Me.SynchronizeToContact()

        'SORT LIST BEFORE OUTPUT
        _Types.Sort(AddressOf Sort)

        'COMPILE DATA
        Dim Data As New List(Of String)

        For i = 0 To _Types.Count - 1
            Dim srcLine As String = _Types(i).ExportLineV2
            If String.IsNullOrEmpty(srcLine) Then
                Continue For
            Else
                Data.Add(srcLine)
            End If
        Next

        Return "" & String.Join("", Data.ToArray()) & ""
    End Function


    Public Function Save(Optional FileName As String = Nothing) As Boolean

        'DETECT FILENAME
        If String.IsNullOrEmpty(FileName) Then FileName = _FileName
        If String.IsNullOrEmpty(FileName) Then Return False

        ' Any exception from Raw or from writing is caught and reported as False. Raw has already
        ' changed the lines by then, even if the write fails. The text is encoded with
        ' Encoding.Default, the same encoding Open reads with.
        Try
            System.IO.File.WriteAllText(FileName, Raw, System.Text.Encoding.Default)
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    Public Function ExportV2(Optional FileName As String = Nothing) As Boolean

        'DETECT FILENAME
        If String.IsNullOrEmpty(FileName) Then FileName = _FileName
        If String.IsNullOrEmpty(FileName) Then Return False

        Try
            ' Mirrors Save but writes the Raw2 text. The same filename fallback and the same
            ' catch-all False apply.
            System.IO.File.WriteAllText(FileName, Raw2, System.Text.Encoding.Default)
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Comparison for List.Sort: orders lines by ascending SortWeight and reports equal weights as
    ''' 0.
    ''' </summary>
    Private Function Sort(Left As LineStructure, Right As LineStructure) As Integer
        If Left.SortWeight > Right.SortWeight Then Return 1
        If Left.SortWeight < Right.SortWeight Then Return -1

        Return 0
    End Function

    ''' <summary>
    ''' Cuts Text into pieces of Length characters, with the remainder in the last slot. The array
    ''' has Text.Length \ Length + 1 slots. Example with length 3: "abcdefg" gives "abc", "def" and
    ''' "g"; "abcdef" gives "abc", "def" and the empty remainder "". A Length of 0 raises
    ''' DivideByZeroException at the array size.
    ''' </summary>
    Private Function StringSplit(Text As String, Length As Integer) As String()
        Dim Output(Text.Length \ Length) As String
        Dim StartIndex As Integer = 0
        Dim Position As Integer = 0

        For StartIndex = 0 To Text.Length - Length Step Length
            Output(Position) = Text.Substring(StartIndex, Length)
            Position += 1
        Next

        ' After the loop, StartIndex sits one step past the last full chunk, so
        ' Substring(StartIndex) is exactly the unfilled tail.
        If Position <= Output.GetUpperBound(0) Then
            Output(Position) = Text.Substring(StartIndex)
        End If

        Return Output
    End Function


#End Region


#Region "Description"

    ''' <summary>
    ''' Display Name
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Description() As String
        Dim Temp As String
        ' Looks up the line stored under the key that Parse maps to ViewName. An explicit view
        ' name always takes priority over any generated one.
        With New LineFinder("Dŏ")
            Dim iName As Integer = _Types.FindIndex(AddressOf .Find)
            If iName >= 0 Then
                'Display Name Exists
                Temp = _Types(iName).Value
            Else
                'Generate Display Name First Time
                If _TemporaryDisplayName Is Nothing Then
                    ' A failed generation returns "" without caching, so the next call tries again
                    ' instead of keeping an empty name.
                    Try
                        _TemporaryDisplayName = GenerateDisplayName()
                    Catch ex As Exception
                        Return ""
                    End Try
                End If
                Temp = _TemporaryDisplayName
            End If
        End With

        Return Temp
    End Function

    ''' <summary>
    ''' Builds a display name from the name, organisation, nickname and e-mail lines, starting from
    ''' OnGenerateDisplayFormat. A missing line makes the DirectCast result Nothing, and touching
    ''' its members throws NullReferenceException. The first Catch maps that to a fallback format
    ''' and re-enters at Retry. Example: LastNameFirstName with no lines at all goes to
    ''' OrganizationLastNameFirstName, whose empty list jumps to NickName. There the name lookup
    ''' fails, so the chain moves to EMailAddress, which returns "".
    ''' </summary>
    Friend Function GenerateDisplayName() As String
        Dim Output As String = ""
        Dim DisplayFormat As eDisplayFormat = OnGenerateDisplayFormat

Retry:
        Try
Redo:
            ' Redo sits inside the Try, so a format reached by GoTo Redo still has its
            ' NullReferenceException handled, with DisplayFormat already set to the new format.
            Select Case DisplayFormat

                Case eDisplayFormat.FirstNameAdditionalNameLastName 'First Additional Last
                    With New LineFinder("O")
                        ' Uses the key that Parse maps to the Name line. With no such line, With
                        ' Nothing throws on the first member access, which sends this format to
                        ' OrganizationFirstNameLastName.
                        With DirectCast(_Types.Find(AddressOf .Find), VCardLineType.Name)
                            ' Prefixes, first name, additional names and last name are joined in
                            ' that order with the joiner string. The Replace then rewrites one
                            ' pairing and Trim removes outer whitespace, so empty parts can leave
                            ' inner joiners behind.
                            Output = String.Concat(String.Join("!", .HonoricPrefixes.ToArray), "!", .FirstName, "!", String.Join("!", .AdditionalNames.ToArray()), "!", .LastName).Replace("""ġ", "!").Trim
                        End With
                    End With

                Case eDisplayFormat.FirstNameLastName 'First Last
                    With New LineFinder("O")
                        With DirectCast(_Types.Find(AddressOf .Find), VCardLineType.Name)
                            ' The same pattern without additional names. Any Nothing part, such as
                            ' a null FirstName, also raises the NullReferenceException that
                            ' triggers the fallback.
                            Output = String.Concat(String.Join("!", .HonoricPrefixes.ToArray), "!", .FirstName, "!", .LastName).Trim
                        End With
                    End With

                Case eDisplayFormat.LastNameFirstName 'Last First
                    With New LineFinder("O")
                        With DirectCast(_Types.Find(AddressOf .Find), VCardLineType.Name)
                            ' Surname-first variant. On failure it falls back to
                            ' OrganizationLastNameFirstName rather than to the given-name-first
                            ' organisation format.
                            Output = String.Concat(String.Join("!", .HonoricPrefixes.ToArray), "!", .LastName, "!", .FirstName).Trim
                        End With
                    End With

                Case eDisplayFormat.LastNameFirstNameAdditionalName 'Last First Additional
                    With New LineFinder("O")
                        With DirectCast(_Types.Find(AddressOf .Find), VCardLineType.Name)
                            ' Surname-first with additional names at the end, with the same
                            ' Replace and Trim as the first-name-first form.
                            Output = String.Concat(String.Join("!", .HonoricPrefixes.ToArray), "!", .LastName, "!", .FirstName, "!", String.Join("!", .AdditionalNames.ToArray())).Replace("""ġ", "!").Trim
                        End With
                    End With
                ' Name parts come first, then the organisation parts wrapped between two marker
                ' entries. The joined text is tidied by the chained Replace calls, which rewrite
                ' the joiner next to those markers.
                Case eDisplayFormat.LastNameFirstNameOrganization

                    Dim NameGroup As Integer
                    With New LineFinder("O")
                        NameGroup = _Types.FindIndex(AddressOf .Find)
                    End With
                    Dim Temp As New List(Of String)
                    Dim tItem As VCardLineType.Name

                    'Extract Name Details
                    If NameGroup >= 0 Then
                        tItem = DirectCast(_Types(NameGroup), VCardLineType.Name)
                        ' A Length used as a condition is true for any nonzero length. A Nothing
                        ' value here throws NullReferenceException, which the Catch treats like a
                        ' missing line.
                        If tItem.LastName.Length Then Temp.Add(String.Concat(String.Join("!", tItem.HonoricPrefixes.ToArray), "!", tItem.LastName))
                        If tItem.FirstName.Length Then Temp.Add(tItem.FirstName)
                    End If

                    'Extract Office Details
                    With New LineFinder("LŐɆ")
                        ' Reuses NameGroup for the organisation index, which is safe because the
                        ' name index is no longer needed.
                        NameGroup = _Types.FindIndex(AddressOf .Find)
                    End With

                    'Extract Organization Details
                    If NameGroup >= 0 Then
                        Dim tItem_O As VCardLineType.Organization = DirectCast(_Types(NameGroup), VCardLineType.Organization)
                        Temp.Add(")")
                        If tItem_O.Name.Length Then Temp.Add(tItem_O.Name)
                        ' The office is prefixed with a fixed literal before being added, and the
                        ' section likewise gets its own prefix.
                        If tItem_O.Office.Length Then Temp.Add(String.Concat("*ĥɊ͏Ьԡ", tItem_O.Office))
                        If tItem_O.Section.Length Then Temp.Add(String.Concat("", tItem_O.Section))
                        Temp.Add("(")
                    End If

                    ' With neither a name nor an organisation line, Temp is empty and this format
                    ' hands over to NickName without leaving the Try.
                    If Temp.Count = 0 Then
                        'Nothing found - process next option
                        DisplayFormat = eDisplayFormat.NickName
                        GoTo Redo
                    End If

                    Output = String.Join("!", Temp.ToArray()).Replace("*ġ", ")").Replace("""Ĩ", "(").Replace("*ĭ", ")").Replace("*Ĩ", "")

                Case eDisplayFormat.NickName
                    'Check if NickName exists
                    With New LineFinder("")
                        ' The index only tests for presence. The Find just below fetches the same
                        ' first match again.
                        Dim NickNameGroup As Integer = _Types.FindIndex(AddressOf .Find)

                        If NickNameGroup >= 0 Then
                            With DirectCast(_Types.Find(AddressOf .Find), VCardLineType.NickName)
                                Output = String.Join("!", .NickNames.ToArray).Trim
                            End With
                        Else
                            'Try and Find First Name 
                            With New LineFinder(GetType(VCardLineType.Name))
                                ' With no nickname line, it falls back to the first line whose
                                ' exact type is Name. A non-empty first name is returned directly,
                                ' skipping the Output path, and otherwise the last name is used,
                                ' even if empty. With no Name line, With Nothing throws and the
                                ' chain moves on to EMailAddress.
                                With DirectCast(_Types.Find(AddressOf .FindByType), VCardLineType.Name)
                                    If .FirstName.Length Then
                                        Return .FirstName
                                    End If
                                    Output = .LastName
                                End With
                            End With
                        End If
                    End With

                ' Organisation parts come first, then the name parts wrapped in the marker
                ' entries. After the same Replace chain, Trim strips leading and trailing commas
                ' and spaces left by empty parts.
                Case eDisplayFormat.OrganizationLastNameFirstName
                    Dim Temp As New List(Of String)
                    Dim iGroup As Integer

                    'Extract Office Details
                    With New LineFinder("LŐɆ")
                        iGroup = _Types.FindIndex(AddressOf .Find)
                    End With

                    'Extract Organization Details
                    If iGroup >= 0 Then
                        Dim tItem As VCardLineType.Organization = DirectCast(_Types(iGroup), VCardLineType.Organization)
                        If tItem.Name.Length Then Temp.Add(tItem.Name)
                        If tItem.Office.Length Then Temp.Add(String.Concat("*ĥɊ͏Ьԡ", tItem.Office))
                        If tItem.Section.Length Then Temp.Add(String.Concat("", tItem.Section))
                    End If

                    With New LineFinder("O")
                        iGroup = _Types.FindIndex(AddressOf .Find)
                    End With
                    If iGroup >= 0 Then
                        Dim tItem As VCardLineType.Name = DirectCast(_Types(iGroup), VCardLineType.Name)
                        Temp.Add(")")
                        If tItem.LastName.Length Then Temp.Add(String.Concat(String.Join("!", tItem.HonoricPrefixes.ToArray), "!", tItem.LastName))
                        If tItem.FirstName.Length Then Temp.Add(tItem.FirstName)
                        Temp.Add("(")
                    End If

                    If Temp.Count = 0 Then
                        'Nothing found - process next option
                        DisplayFormat = eDisplayFormat.NickName
                        GoTo Redo
                    End If

                    Output = String.Join("!", Temp.ToArray()).Replace("*ġ", ")").Replace("""Ĩ", "(").Replace("*ĭ", ")").Replace("*Ĩ", "").Trim(","c, " "c)

                ' Like OrganizationLastNameFirstName, but the first name comes before the prefixed
                ' last name inside the markers.
                Case eDisplayFormat.OrganizationFirstNameLastName
                    Dim Temp As New List(Of String)
                    Dim iGroup As Integer

                    'Extract Office Details
                    With New LineFinder("LŐɆ")
                        iGroup = _Types.FindIndex(AddressOf .Find)
                    End With

                    'Extract Organization Details
                    If iGroup >= 0 Then
                        Dim tItem As VCardLineType.Organization = DirectCast(_Types(iGroup), VCardLineType.Organization)
                        If tItem.Name.Length Then Temp.Add(tItem.Name)
                        If tItem.Office.Length Then Temp.Add(String.Concat("*ĥɊ͏Ьԡ", tItem.Office))
                        If tItem.Section.Length Then Temp.Add(String.Concat("", tItem.Section))
                    End If

                    'Extract Name Details
                    With New LineFinder("O")
                        iGroup = _Types.FindIndex(AddressOf .Find)
                    End With
                    If iGroup >= 0 Then
                        Dim tItem As VCardLineType.Name = DirectCast(_Types(iGroup), VCardLineType.Name)
                        Temp.Add(")")
                        If tItem.FirstName.Length Then Temp.Add(tItem.FirstName)
                        If tItem.LastName.Length Then Temp.Add(String.Concat(String.Join("!", tItem.HonoricPrefixes.ToArray), "!", tItem.LastName))
                        Temp.Add("(")
                    End If

                    If Temp.Count = 0 Then
                        'Nothing found - process next option
                        DisplayFormat = eDisplayFormat.NickName
                        GoTo Redo
                    End If

                    Output = String.Join("!", Temp.ToArray()).Replace("*ġ", ")").Replace("""Ĩ", "(").Replace("*ĭ", ")").Replace("*Ĩ", "").Trim(","c, " "c)


                ' Name parts come first, then the organisation inside the markers. Unlike the
                ' organisation-first formats, there is no final comma and space Trim.
                Case eDisplayFormat.FirstNameLastNameOrganization
                    Dim Temp As New List(Of String)
                    Dim iGroup As Integer

                    'Extract Name Details
                    With New LineFinder("O")
                        iGroup = _Types.FindIndex(AddressOf .Find)
                    End With
                    If iGroup >= 0 Then
                        Dim tItem As VCardLineType.Name = DirectCast(_Types(iGroup), VCardLineType.Name)
                        If tItem.FirstName.Length Then Temp.Add(tItem.FirstName)
                        If tItem.LastName.Length Then Temp.Add(String.Concat(String.Join("!", tItem.HonoricPrefixes.ToArray), "!", tItem.LastName))
                    End If

                    'Extract Office Details
                    With New LineFinder("LŐɆ")
                        iGroup = _Types.FindIndex(AddressOf .Find)
                    End With

                    'Extract Organization Details
                    If iGroup >= 0 Then
                        Dim tItem As VCardLineType.Organization = DirectCast(_Types(iGroup), VCardLineType.Organization)
                        Temp.Add(")")
                        If tItem.Name.Length Then Temp.Add(tItem.Name)
                        If tItem.Office.Length Then Temp.Add(String.Concat("*ĥɊ͏Ьԡ", tItem.Office))
                        If tItem.Section.Length Then Temp.Add(String.Concat("", tItem.Section))
                        Temp.Add("(")
                    End If

                    If Temp.Count = 0 Then
                        'Nothing found - process next option
                        DisplayFormat = eDisplayFormat.NickName
                        GoTo Redo
                    End If

                    Output = String.Join("!", Temp.ToArray()).Replace("*ġ", ")").Replace("""Ĩ", "(").Replace("*ĭ", ")").Replace("*Ĩ", "")

                ' Combines a surname-first name with the first e-mail line's address placed
                ' between two marker strings. Without name parts it returns the bare address, or
                ' "" when there is no e-mail line either. With a name but no e-mail line, the
                ' result still carries both markers around an empty address.
                Case eDisplayFormat.EMailAddress
                    Dim Temp As List(Of String)
                    Dim iGroup As Integer

                    'Extract Name Details
                    With New LineFinder("O")
                        iGroup = _Types.FindIndex(AddressOf .Find)
                        Temp = New List(Of String)
                        If iGroup >= 0 Then
                            Dim tItem As VCardLineType.Name = DirectCast(_Types(iGroup), VCardLineType.Name)
                            If tItem.LastName.Length Then Temp.Add(String.Concat(String.Join("!", tItem.HonoricPrefixes.ToArray), "!", tItem.LastName))
                            If tItem.FirstName.Length Then Temp.Add(tItem.FirstName)
                        End If

                        ' Count used as a condition is true for any nonzero count, so Output is
                        ' set only when some name part exists.
                        If Temp.Count Then Output = String.Join("!", Temp)
                    End With

                    Dim Email As String = ""

                    'Detect if EMail Exists
                    With New LineFinder("@ŉɂ͋э")
                        ' Uses the key that Parse maps to EMail, and the address of the first such
                        ' line wins.
                        iGroup = _Types.FindIndex(AddressOf .Find)
                        If iGroup >= 0 Then
                            Email = DirectCast(_Types(iGroup), VCardLineType.EMail).Address
                        End If

                        If Temp.Count = 0 Then
                            If iGroup = -1 Then
                                Return ""
                            Else
                                Return Email
                            End If
                        End If

                        Return String.Concat(Output, ")", Email, "(")

                    End With

                Case eDisplayFormat.Error
                    ' The Error format always yields an empty name and never starts the fallback
                    ' chain.
                    Return ""

                Case Else
                    'GENERATED OUTPUT
                    With New LineFinder("O")
                        Dim Name As VCardLineType.Name = DirectCast(_Types.Find(AddressOf .Find), VCardLineType.Name)
                        If Name Is Nothing Then
                            Throw New ApplicationException(VCardLanguageResource.GetString(VCardLanguageResource.ResourceIndex.ExceptionNoValidValue))
                        End If
                        Output = String.Concat(Name.LastName, "!", Name.FirstName).Trim
                    End With

            End Select

        Catch ex As NullReferenceException
            ' Given-name-first formats fall back to OrganizationFirstNameLastName and
            ' surname-first formats to OrganizationLastNameFirstName. All organisation formats
            ' fall back to NickName, and NickName falls back to EMailAddress. EMailAddress and
            ' Error have no successor and fall through to return "". Each step moves along a chain
            ' that ends at EMailAddress, so the retries always stop.
            Select Case DisplayFormat
                Case eDisplayFormat.FirstNameAdditionalNameLastName
                    DisplayFormat = eDisplayFormat.OrganizationFirstNameLastName
                    GoTo Retry
                Case eDisplayFormat.FirstNameLastName
                    DisplayFormat = eDisplayFormat.OrganizationFirstNameLastName
                    GoTo Retry
                Case eDisplayFormat.LastNameFirstName
                    DisplayFormat = eDisplayFormat.OrganizationLastNameFirstName
                    GoTo Retry
                Case eDisplayFormat.LastNameFirstNameAdditionalName
                    DisplayFormat = eDisplayFormat.OrganizationLastNameFirstName
                    GoTo Retry
                Case eDisplayFormat.LastNameFirstNameOrganization
                    DisplayFormat = eDisplayFormat.NickName
                    GoTo Retry
                Case eDisplayFormat.OrganizationLastNameFirstName
                    DisplayFormat = eDisplayFormat.NickName
                    GoTo Retry
                Case eDisplayFormat.OrganizationFirstNameLastName
                    DisplayFormat = eDisplayFormat.NickName
                    GoTo Retry
                Case eDisplayFormat.FirstNameLastNameOrganization
                    DisplayFormat = eDisplayFormat.NickName
                    GoTo Retry
                Case eDisplayFormat.NickName
                    DisplayFormat = eDisplayFormat.EMailAddress
                    GoTo Retry
                Case eDisplayFormat.EMailAddress
                Case eDisplayFormat.Error
            End Select
            Return ""

        Catch ex As Exception
            ' Any other exception yields text derived from the remembered file path with two fixed
            ' substrings removed, or "" when no path is known.
            If String.IsNullOrEmpty(_FileName) Then Return ""
            Return _FileName.Replace("*ŵɡͧ", "").Replace("*ŕɁ͇", "")
        End Try

        ' Reached only by formats that set Output and did not return early inside their case.
        Return Output
    End Function

#End Region

#Region "Support Class"

    ''' <summary>
    ''' Holds one set of criteria (key, CLR type, location) and exposes them as predicates for
    ''' List.Find, FindAll and FindIndex via AddressOf. Fields a constructor does not set keep
    ''' Nothing or Destination.Unknown, so each predicate is only meaningful with the constructor
    ''' that fills its fields.
    ''' </summary>
    Private Class LineFinder

        Private _FindString As String = Nothing
        Private _Location As Destination = Destination.Unknown
        Private _Type As Type = Nothing

        Public Sub New(FindString As String)
            _FindString = FindString
        End Sub

        Public Sub New(FindString As String, Location As Destination)
            _FindString = FindString
            _Location = Location
        End Sub

        Public Sub New(Type As Type)
            _Type = Type
        End Sub

        Public Sub New(Type As Type, Location As Destination)
            _Location = Location
            _Type = Type
        End Sub

        Public Function Find(Type As LineStructure) As Boolean
            If Type Is Nothing Then Return False
            ' Compares with the VB = operator, so the project's Option Compare setting decides
            ' case sensitivity. Null items in the list simply do not match.
            Return Type.ID = _FindString
        End Function

        Public Function FindWithLocation(Type As LineStructure) As Boolean
            Dim TypeWithLocation As VCardItemByLocation = TryCast(Type, VCardItemByLocation)
            If TypeWithLocation Is Nothing Then Return False
            ' Only lines that are VCardItemByLocation can match, because TryCast yields Nothing
            ' for every other line class.
            Return Type.ID = _FindString AndAlso DirectCast(Type, VCardItemByLocation).Location = Me._Location
        End Function

        Public Function FindByType(Type As LineStructure) As Boolean
            ' Exact runtime-type comparison through the shared Object.Equals. A null item in the
            ' list would throw on GetType here.
            Return Equals(Type.GetType, Me._Type)
        End Function

        Public Function FindByTypePreferred(Type As LineStructure) As Boolean
            ' Same exact-type test, further narrowed to lines flagged IsPreferred.
            If Equals(Type.GetType, Me._Type) AndAlso Type.IsPreferred Then Return True
            Return False
        End Function

        Public Function FindByTypeWithLocation(Type As LineStructure) As Boolean
            Dim TypeWithLocation As VCardItemByLocation = TryCast(Type, VCardItemByLocation)
            If TypeWithLocation Is Nothing Then Return False
            ' Requires the exact type and the same Location, and rejects lines without a location
            ' first.
            Return Equals(Type.GetType, Me._Type) AndAlso DirectCast(Type, VCardItemByLocation).Location = Me._Location
        End Function

        Public Function FindByTypeWithLocationPreferred(Type As LineStructure) As Boolean
            Dim TypeWithLocation As VCardItemByLocation = TryCast(Type, VCardItemByLocation)
            If TypeWithLocation Is Nothing Then
                Return False
            Else
                ' Adds the IsPreferred requirement to the type and location test. Every other path
                ' returns False.
                If Equals(Type.GetType, Me._Type) AndAlso DirectCast(Type, VCardItemByLocation).Location = Me._Location Then
                    If Type.IsPreferred Then
                        Return True
                    End If
                End If
            End If
            Return False
        End Function

    End Class

#End Region


#Region "Synchronization"

    Public Sub SynchronizeFromContact()
        ' Walks backward so RemoveAt never shifts an index still to be visited. The line kinds
        ' listed here are the ones rebuilt from the Contact fields below, and every other kind,
        ' such as nickname or birthday lines, survives untouched.
        Dim Index As Integer = _Types.Count
        If Index > 0 Then
            For tIndex As Integer = _Types.Count - 1 To 0 Step -1
                Dim Type As Type = _Types(tIndex).GetType
                Dim DeleteType As Boolean = True
                Select Case True
                    Case Type.Equals(GetType(VCardLineType.ViewName))
                        _Types.RemoveAt(tIndex) 'Clear out ViewName
                        Exit Select
                    Case Type.Equals(GetType(VCardLineType.Name))
                        _Types.RemoveAt(tIndex) 'Clear out Name
                        Exit Select
                    Case Type.Equals(GetType(VCardLineType.Address))
                        _Types.RemoveAt(tIndex) 'Clear out Addresses
                        Exit Select
                    Case Type.Equals(GetType(VCardLineType.Telephone))
                        _Types.RemoveAt(tIndex) 'Clear out Telephones
                        Exit Select
                    Case Type.Equals(GetType(VCardLineType.Label))
                        ' Parcel labels are kept because ExportLstLabel only ever rebuilds a
                        ' postal label, and ImportLstLabel ignores parcel labels.
                        If DirectCast(_Types(tIndex), VCardLineType.Label).IsParcel Then Continue For
                        _Types.RemoveAt(tIndex) 'Clear out Labels
                        Exit Select
                    Case Type.Equals(GetType(VCardLineType.Organization))
                        _Types.RemoveAt(tIndex) 'Clear out Organization
                        Exit Select
                    Case Type.Equals(GetType(VCardLineType.JobRole))
                        _Types.RemoveAt(tIndex) 'Clear out Job Role
                        Exit Select
                    Case Type.Equals(GetType(VCardLineType.JobTitle))
                        _Types.RemoveAt(tIndex) 'Clear out Job Title
                        Exit Select
                    Case Type.Equals(GetType(VCardLineType.EMail))
                        _Types.RemoveAt(tIndex) 'Clear out EMail
                        Exit Select
                    Case Type.Equals(GetType(VCardLineType.Url))
                        _Types.RemoveAt(tIndex) 'Clear out URL
                        Exit Select
                    Case Type.Equals(GetType(VCardLineType.Note))
                        _Types.RemoveAt(tIndex) 'Clear out Note
                        Exit Select
                    Case Type.Equals(GetType(VCardLineType.Photo))
                        _Types.RemoveAt(tIndex) 'Clear out Photo
                        Exit Select
                    Case Type.Equals(GetType(VCardLineType.Logo))
                        _Types.RemoveAt(tIndex) 'Clear out Logo
                        Exit Select
                End Select
            Next
        End If

        'Process Name
        If String.IsNullOrEmpty(MyBase.LastName) AndAlso String.IsNullOrEmpty(MyBase.FirstName) AndAlso String.IsNullOrEmpty(MyBase.AdditionalName) AndAlso String.IsNullOrEmpty(MyBase.HonoricPrefix) AndAlso String.IsNullOrEmpty(MyBase.HonoricSuffix) Then
            'Do nothing
        Else
            Dim Temp As New VCardLineType.Name
            With DirectCast(Temp, VCardLineType.Name)
                .LastName = MyBase.LastName
                .FirstName = MyBase.FirstName
                ' Name parts held as one Contact string are split on the listed separators into
                ' list entries, with empty pieces dropped.
                .AdditionalNames.AddRange(MyBase.AdditionalName.Split({"-", ":", "!"}, StringSplitOptions.RemoveEmptyEntries))
                .HonoricPrefixes.AddRange(If(MyBase.HonoricPrefix, "").Split({".ġ", "9ġ", "-", ":"}, StringSplitOptions.RemoveEmptyEntries))
                .HonoricSuffixes.AddRange(If(MyBase.HonoricSuffix, "").Split({".ġ", "9ġ", "-", ":"}, StringSplitOptions.RemoveEmptyEntries))
            End With
            _Types.Add(Temp)
        End If

        'Process Address
        ExportLstLocationData(_Work, Destination.work)
        ExportLstLocationData(_Home, Destination.home)
        'Telephone
        ExportLstTelephone(_Work, Destination.work, False)
        ExportLstTelephone(_Home, Destination.home, False)
        'Email
        ExportLstEMail(_Work, Destination.work)
        ExportLstEMail(_Home, Destination.home)
        'Url
        ExportLstUrl(_Work, Destination.work)
        ExportLstUrl(_Home, Destination.home)
        'Label
        ExportLstLabel(_Work, Destination.work)
        ExportLstLabel(_Home, Destination.home)

        'Process Remaining items
        If Not String.IsNullOrEmpty(MyBase.Note) Then
            Dim Temp As New VCardLineType.Note
            With DirectCast(Temp, VCardLineType.Note)
                .Item.Add(MyBase.Note)
            End With
            _Types.Add(Temp)
        End If

        If MyBase.Photo IsNot Nothing Then
            Dim Temp As New VCardLineType.Photo
            ' Image.Clone gives the line its own image object, so later changes to the Contact
            ' photo do not reach the line.
            DirectCast(Temp, VCardLineType.Photo).Image = CType(MyBase.Photo.Clone(), Drawing.Image)
            _Types.Add(Temp)
        End If

        If MyBase.Logo IsNot Nothing Then
            Dim Temp As New VCardLineType.Logo
            DirectCast(Temp, VCardLineType.Logo).Image = CType(MyBase.Logo.Clone(), Drawing.Image)
            _Types.Add(Temp)
        End If

        'Process Organization
        If Not String.IsNullOrEmpty(MyBase.Organization) OrElse Not String.IsNullOrEmpty(MyBase.Office) OrElse Not String.IsNullOrEmpty(MyBase.Section) Then
            Dim Temp As New VCardLineType.Organization
            With DirectCast(Temp, VCardLineType.Organization)
                .Name = MyBase.Organization
                .Office = MyBase.Office
                .Section = MyBase.Section
            End With
            _Types.Add(Temp)
        End If

        If Not String.IsNullOrEmpty(MyBase.JobTitle) Then
            Dim Temp As New VCardLineType.JobTitle
            With DirectCast(Temp, VCardLineType.JobTitle)
                ' The job title is split on the listed separators, and each piece becomes an entry
                ' of the Title list.
                .Title.AddRange(MyBase.JobTitle.Split({"!", ":", "-"}, StringSplitOptions.RemoveEmptyEntries))
            End With
            _Types.Add(Temp)
        End If

        If Not String.IsNullOrEmpty(MyBase.JobRole) Then
            Dim Temp As New VCardLineType.JobRole
            With DirectCast(Temp, VCardLineType.JobRole)
                .Role.AddRange(MyBase.JobRole.Split({"!", ":", "-"}, StringSplitOptions.RemoveEmptyEntries))
            End With
            _Types.Add(Temp)
        End If

        'Process Display Name
        If String.IsNullOrEmpty(MyBase.DisplayName) Then

            'Refresh Display Name
            Dim DisplayName_String As String = GenerateDisplayName()
            If String.IsNullOrEmpty(DisplayName_String) Then
                Exit Sub
            Else
                MyBase.DisplayName = DisplayName_String
            End If

        End If

        ' The view-name line is added last, after every other rebuilt line.
        Dim tViewName As New VCardLineType.ViewName
        With DirectCast(tViewName, VCardLineType.ViewName)
            .Text = MyBase.DisplayName
        End With
        _Types.Add(tViewName)

    End Sub

    ''' <summary>
    ''' Überträgt die Zeilen der Visitenkarte in die Felder des Kontakts (Gegenstück zu
    ''' SynchronizeFromContact): Namen, Firma, Tätigkeit, Notiz, Bilder und je Ort Anschrift,
    ''' Telefon, E-Mail, Webseite und Anschriftenetikett.
    ''' </summary>
    Public Sub SynchronizeToContact()
        ' Each lookup takes the first line of the exact type through the Type indexer. A missing
        ' line resets the matching Contact fields to "" or Nothing, so fields never keep values
        ' from an earlier state.
        Dim NameLine As VCardLineType.Name = DirectCast(Types(GetType(VCardLineType.Name)), VCardLineType.Name)
        If NameLine Is Nothing Then
            MyBase.LastName = ""
            MyBase.FirstName = ""
            MyBase.AdditionalName = ""
            MyBase.HonoricPrefix = ""
            MyBase.HonoricSuffix = ""
        Else
            MyBase.LastName = NameLine.LastName
            MyBase.FirstName = NameLine.FirstName
            ' List parts are joined with single spaces, so separators used when splitting in
            ' SynchronizeFromContact do not come back unchanged.
            MyBase.AdditionalName = String.Join(" ", NameLine.AdditionalNames.ToArray)
            MyBase.HonoricPrefix = String.Join(" ", NameLine.HonoricPrefixes.ToArray)
            MyBase.HonoricSuffix = String.Join(" ", NameLine.HonoricSuffixes.ToArray)
        End If

        Dim ViewNameLine As VCardLineType.ViewName = DirectCast(Types(GetType(VCardLineType.ViewName)), VCardLineType.ViewName)
        MyBase.DisplayName = If(ViewNameLine Is Nothing, "", ViewNameLine.Text)

        Dim OrganizationLine As VCardLineType.Organization = DirectCast(Types(GetType(VCardLineType.Organization)), VCardLineType.Organization)
        MyBase.Organization = If(OrganizationLine Is Nothing, "", OrganizationLine.Name)
        MyBase.Section = If(OrganizationLine Is Nothing, "", OrganizationLine.Section)
        MyBase.Office = If(OrganizationLine Is Nothing, "", OrganizationLine.Office)

        Dim JobTitleLine As VCardLineType.JobTitle = DirectCast(Types(GetType(VCardLineType.JobTitle)), VCardLineType.JobTitle)
        ' Job title, job role and note entries are joined with ", ".
        MyBase.JobTitle = If(JobTitleLine Is Nothing, "", String.Join(", ", JobTitleLine.Title.ToArray))
        Dim JobRoleLine As VCardLineType.JobRole = DirectCast(Types(GetType(VCardLineType.JobRole)), VCardLineType.JobRole)
        MyBase.JobRole = If(JobRoleLine Is Nothing, "", String.Join(", ", JobRoleLine.Role.ToArray))

        Dim NoteLine As VCardLineType.Note = DirectCast(Types(GetType(VCardLineType.Note)), VCardLineType.Note)
        MyBase.Note = If(NoteLine Is Nothing, "", String.Join(", ", NoteLine.Item.ToArray))

        Dim PhotoLine As VCardLineType.Photo = DirectCast(Types(GetType(VCardLineType.Photo)), VCardLineType.Photo)
        MyBase.Photo = If(PhotoLine Is Nothing, Nothing, PhotoLine.Image)
        Dim LogoLine As VCardLineType.Logo = DirectCast(Types(GetType(VCardLineType.Logo)), VCardLineType.Logo)
        MyBase.Logo = If(LogoLine Is Nothing, Nothing, LogoLine.Image)

        ' Work is read before home. Each helper looks only at lines whose Location equals the
        ' given destination.
        ImportLstLocationData(_Work, Destination.work)
        ImportLstLocationData(_Home, Destination.home)
        ImportLstTelephone(_Work, Destination.work)
        ImportLstTelephone(_Home, Destination.home)
        ' ImportLstLabel leaves the field untouched when no postal label exists, so the caller
        ' clears it here to avoid keeping a stale label.
        If Not ImportLstLabel(_Work, Destination.work) Then _Work.AddressLabel = ""
        If Not ImportLstLabel(_Home, Destination.home) Then _Home.AddressLabel = ""
        _Work.EMail = JoinLocationValues(GetType(VCardLineType.EMail), Destination.work)
        _Home.EMail = JoinLocationValues(GetType(VCardLineType.EMail), Destination.home)
        _Work.URL = JoinLocationValues(GetType(VCardLineType.Url), Destination.work)
        _Home.URL = JoinLocationValues(GetType(VCardLineType.Url), Destination.home)
    End Sub

    ''' <summary>
    ''' Name, nach dem Visitenkarten sortiert werden: der Familienname, ohne ihn der Anzeigename.
    ''' </summary>
    Public ReadOnly Property LastOrFullName As String
        Get
            Dim NameLine As VCardLineType.Name = DirectCast(Types(GetType(VCardLineType.Name)), VCardLineType.Name)
            ' A non-empty last name wins. Otherwise Description supplies the view name or a
            ' generated and cached name.
            If NameLine IsNot Nothing AndAlso NameLine.LastName.Length > 0 Then Return NameLine.LastName
            Return Description()
        End Get
    End Property

    Protected Function ImportLstLocationData(ByVal context As Contact.LocationData, ByVal Location As Destination) As Boolean
        Dim Finder As New LineFinder(GetType(VCardLineType.Address), Location)
        ' Takes the first Address line for this location. With none, every address field is set to
        ' "" rather than left unchanged.
        Dim Address As VCardLineType.Address = DirectCast(_Types.Find(AddressOf Finder.FindByTypeWithLocation), VCardLineType.Address)
        With context
            .Street = If(Address Is Nothing, "", Address.Street)
            .ExtendedAddress = If(Address Is Nothing, "", Address.ExtendedAddress)
            .PostalCode = If(Address Is Nothing, "", Address.PostalCode)
            .PostOfficeBox = If(Address Is Nothing, "", Address.PostOfficeBox)
            .City = If(Address Is Nothing, "", Address.City)
            .Region = If(Address Is Nothing, "", Address.Region)
            .Country = If(Address Is Nothing, "", Address.Country)
        End With
        Return Address IsNot Nothing
    End Function

    ' Werte (E-Mail, Webseite) eines Orts, durch "-" getrennt wie in SynchronizeFromContact gelesen
    Private Function JoinLocationValues(ByVal LineType As Type, ByVal Location As Destination) As String
        Dim Finder As New LineFinder(LineType, Location)
        ' Joins the Value of every line of that type at that location in list order. With no
        ' matching line the result is "".
        Return String.Join("-", _Types.FindAll(AddressOf Finder.FindByTypeWithLocation).ConvertAll(Function(l) l.Value()).ToArray)
    End Function

#Region "Location Transmissions"

    Protected Function ExportLstLocationData(ByVal context As Contact.LocationData, ByVal Location As Destination) As Boolean
        With context

            'Interface requires at least One Street Field Value
            'Enforce Street Requirement
            If String.IsNullOrEmpty(.Street) AndAlso String.IsNullOrEmpty(.ExtendedAddress) AndAlso String.IsNullOrEmpty(.PostalCode) AndAlso String.IsNullOrEmpty(.PostOfficeBox) AndAlso String.IsNullOrEmpty(.City) AndAlso String.IsNullOrEmpty(.Region) AndAlso String.IsNullOrEmpty(.Country) Then Exit Function

            Dim Temp As New VCardLineType.Address
            Temp.Street = .Street
            Temp.ExtendedAddress = .ExtendedAddress
            Temp.PostalCode = .PostalCode
            Temp.PostOfficeBox = .PostOfficeBox
            Temp.City = .City
            Temp.Region = .Region
            Temp.Country = .Country
            Temp.Location = CType(Location, Destination)

            'Enforce Country Requirement
            If String.IsNullOrEmpty(.Country) OrElse .Country.ToLower.Contains("new zealand") OrElse .Country.ToLower.Contains("australia") Then
                Temp.International = Country.dom
            Else
                Temp.International = Country.intl
            End If

            _Types.Add(Temp)
            Return True

        End With
    End Function

    Protected Function ExportLstTelephone(ByVal context As Contact.LocationData, ByVal Location As Destination, Optional IsPreferred As Boolean = False) As Boolean
        Dim BlnPhoneExists As Boolean = False
        With context

            If Not String.IsNullOrEmpty(.Phone) Then
                BlnPhoneExists = True
                ' Each field may hold several numbers separated by "-", and every trimmed piece
                ' becomes its own Telephone line. For example, "x - y" yields two lines, "x" and
                ' "y".
                Dim tPhones() As String = .Phone.Split({"-"}, StringSplitOptions.RemoveEmptyEntries)
                For Each tPhone In tPhones
                    Dim Temp As New VCardLineType.Telephone
                    With DirectCast(Temp, VCardLineType.Telephone)
                        .Location = CType(Location, Destination)
                        .Type = TelefonType.Standard
                        .Voice = True
                        ' Only standard voice lines take the IsPreferred argument. Mobile and fax
                        ' lines are created without setting it.
                        .IsPreferred = IsPreferred
                        .Number = tPhone.Trim()
                    End With
                    _Types.Add(Temp)
                Next
            End If

            If Not String.IsNullOrEmpty(.MobilePhone) Then
                BlnPhoneExists = True
                Dim tPhones() As String = .MobilePhone.Split({"-"}, StringSplitOptions.RemoveEmptyEntries)
                For Each tPhone In tPhones
                    Dim Temp As New VCardLineType.Telephone
                    With DirectCast(Temp, VCardLineType.Telephone)
                        .Location = CType(Location, Destination)
                        ' Mobile numbers are written as cell-type voice lines for this location.
                        .Type = TelefonType.cell
                        .Voice = True
                        .Number = tPhone.Trim()
                    End With
                    _Types.Add(Temp)
                Next
            End If

            If Not String.IsNullOrEmpty(.Fax) Then
                BlnPhoneExists = True
                Dim tPhones() As String = .Fax.Split({"-"}, StringSplitOptions.RemoveEmptyEntries)
                For Each tPhone In tPhones
                    Dim Temp As New VCardLineType.Telephone
                    With DirectCast(Temp, VCardLineType.Telephone)
                        .Location = CType(Location, Destination)
                        .Type = TelefonType.Standard
                        ' Fax numbers are written as standard-type lines with Faximile set rather
                        ' than Voice.
                        .Faximile = True
                        .Number = tPhone.Trim()
                    End With
                    _Types.Add(Temp)
                Next
            End If

        End With

        ' True when any of the three fields was non-empty, even if splitting left no pieces.
        Return BlnPhoneExists
    End Function

    Protected Function ExportLstEMail(ByVal context As Contact.LocationData, ByVal Location As Destination) As Boolean
        With context

            If String.IsNullOrEmpty(.EMail) Then
                Return False
            Else
                ' One EMail line is added per "-" separated, trimmed address. Only when there is
                ' exactly one address is that line marked preferred, and with several none is
                ' marked.
                Dim tEmail() As String = .EMail.Split({"-"}, StringSplitOptions.RemoveEmptyEntries)
                Dim tItem As VCardLineType.EMail = Nothing
                For Each Address As String In tEmail
                    tItem = New VCardLineType.EMail
                    tItem.Address = Address.Trim
                    tItem.Location = Location
                    _Types.Add(tItem)
                Next
                If tEmail.Length = 1 Then
                    Dim tListEmail As VCardLineType.EMail = tItem
                    If tListEmail IsNot Nothing Then tItem.IsPreferred = True
                End If
                Return True
            End If
        End With
    End Function

    Protected Function ExportLstUrl(ByVal context As Contact.LocationData, ByVal Location As Destination) As Boolean
        With context
            If String.IsNullOrEmpty(.URL) Then
                Return False
            Else
                ' One Url line is added per "-" separated, trimmed entry. It returns True for any
                ' non-empty field and False only for an empty one.
                Dim tUrl() As String = .URL.Split({"-"}, StringSplitOptions.RemoveEmptyEntries)
                Dim tItem As New VCardLineType.Url
                For Each Address As String In tUrl
                    tItem = New VCardLineType.Url
                    tItem.URL = Address.Trim
                    tItem.Location = Location
                    _Types.Add(tItem)
                Next
            End If
        End With
        Return True
    End Function

    Protected Function ExportLstLabel(ByVal context As Contact.LocationData, ByVal Location As Destination) As Boolean
        With context
            If String.IsNullOrEmpty(.AddressLabel) Then Return False
            ' A single postal Label line is written per location, with the same domestic or
            ' international country rule as addresses.
            Dim tLabel As New VCardLineType.Label
            tLabel.Text = .AddressLabel
            tLabel.Location = Location
            tLabel.IsPostal = True

            'Determine Country
            If String.IsNullOrEmpty(.Country) OrElse .Country.ToLower.Contains("new zealand") OrElse .Country.ToLower.Contains("australia") Then
                tLabel.International = Country.dom
            Else
                tLabel.International = Country.intl
            End If

            _Types.Add(tLabel)
            Return True
        End With
    End Function

#End Region

#Region "Location Importing"

    Protected Function ImportLstTelephone(ByVal context As Contact.LocationData, ByVal Location As Destination) As Boolean

        Dim ReturnValue As Boolean = False
        Dim Finder As New LineFinder(GetType(VCardLineType.Telephone), Location)
        ' Collects every Telephone line for this location in list order. All three Contact fields
        ' are cleared first, so numbers from earlier calls never linger.
        Dim Phones() As LineStructure = _Types.FindAll(AddressOf Finder.FindByTypeWithLocation).ToArray()

        If Phones.Length = 0 Then
            With context
                .Phone = ""
                .Fax = ""
                .MobilePhone = ""
            End With
        Else
            'Reset
            With context
                .Phone = ""
                .Fax = ""
                .MobilePhone = ""
            End With

            Dim blnPhone As Boolean = False
            Dim blnFax As Boolean = False
            Dim blnPreferredFound As Boolean = False
            Dim blnMobilePhone As Boolean = False

            If Phones.Length > 0 Then ReturnValue = True

            'Add collected data to Contact
            For Each Telephone As VCardLineType.Telephone In Phones

                With Telephone

                    'Process Standard Types
                    Select Case True

                        ' Standard and ISDN voice numbers are appended after the joiner until a
                        ' preferred one is met. That preferred number replaces the field and stops
                        ' further appends. Trace for lines [A, B preferred, C]: A makes Phone the
                        ' joiner plus "A", B sets Phone to "B" and blnPhone, and C is skipped, so
                        ' the result is "B".
                        Case .Type = TelefonType.Standard, .Type = TelefonType.isdn
                            If .Voice Then
                                If .IsPreferred Then
                                    If Not blnPhone Then context.Phone = .Number
                                    blnPhone = True
                                End If
                                If Not blnPhone Then context.Phone = String.Concat(context.Phone, "-", .Number)
                            End If

                            'For Standard telephones - process if telephone is also a fax
                            If .Faximile Then
                                If .IsPreferred Then
                                    If Not blnFax Then context.Fax = .Number
                                    blnFax = True
                                End If
                                If Not blnFax Then context.Fax = String.Concat(context.Fax, "-", .Number)
                            End If

                        ' Every cell line overwrites MobilePhone until a preferred cell line is
                        ' seen. After a preferred car line has set blnMobilePhone, only a
                        ' preferred cell can replace it. Trace for [cell X, cell Y preferred, cell
                        ' Z]: X, then Y, with Z ignored, so the result is Y.
                        Case .Type = TelefonType.cell
                            If Not blnPreferredFound Then
                                If blnMobilePhone Then
                                    If .IsPreferred Then
                                        context.MobilePhone = .Number
                                        blnPreferredFound = True
                                    End If
                                Else
                                    context.MobilePhone = .Number
                                End If
                            End If
                            If .IsPreferred Then blnPreferredFound = True

                        ' Car numbers overwrite MobilePhone only while no preferred cell has been
                        ' seen and no preferred car line has set blnMobilePhone.
                        Case .Type = TelefonType.car
                            If Not blnPreferredFound Then
                                If Not blnMobilePhone Then context.MobilePhone = .Number
                                If .IsPreferred Then blnMobilePhone = True
                            End If

                    End Select

                End With

            Next

            context.Phone = context.Phone.TrimStart(","c)
            context.Fax = context.Fax.TrimStart(","c)
        End If

        Return ReturnValue
    End Function

    Protected Function ImportLstLabel(ByVal context As Contact.LocationData, ByVal Location As Destination) As Boolean
        Dim Finder As New LineFinder(GetType(VCardLineType.Label), Location)
        ' Only postal labels count. The first non-parcel label for the location sets AddressLabel,
        ' and parcel-only or missing labels return False without touching the context.
        Dim Labels() As LineStructure = _Types.FindAll(AddressOf Finder.FindByTypeWithLocation).ToArray()

        If Labels.Length = 0 Then Return False

        For Each Address As VCardLineType.Label In Labels
            If Address.IsParcel Then Continue For
            context.AddressLabel = Address.Text
            Return True
        Next

        Return False
    End Function

#End Region

#End Region

#Region "Data Conversion"


    ''' <summary>
    ''' Returns Nothing for a null contact. Otherwise it copies every Contact field onto a new
    ''' Document, using Clone for the images and for Work and Home, then builds the vCard lines from
    ''' those fields with SynchronizeFromContact.
    ''' </summary>
    Public Shared Function FromContact(ByVal Contact As Contact) As Document
        If Contact Is Nothing Then Return Nothing
        Dim Output As New Document
        With Output
            .DisplayName = Contact.DisplayName
            .HonoricPrefix = Contact.HonoricPrefix
            .HonoricSuffix = Contact.HonoricSuffix
            .LastName = Contact.LastName
            .FirstName = Contact.FirstName
            .AdditionalName = Contact.AdditionalName
            .Note = Contact.Note
            .Photo = If(Contact.Photo Is Nothing, Nothing, CType(Contact.Photo.Clone(), Drawing.Image))
            .Logo = If(Contact.Logo Is Nothing, Nothing, CType(Contact.Logo.Clone(), Drawing.Image))
            .Organization = Contact.Organization
            .Office = Contact.Office
            .Section = Contact.Section
            .JobTitle = Contact.JobTitle
            .JobRole = Contact.JobRole
            .Work = Contact.Work.Clone
            .Home = Contact.Home.Clone
        End With
        ' Synchronising last makes the line list reflect the copied fields before the document is
        ' returned.
        Output.SynchronizeFromContact()
        Return Output
    End Function

#End Region

    Public Function Version() As String
        ' Reads the first line of exact type Version and returns a fixed fallback literal when the
        ' document has none.
        Dim Data As VCardLineType.Version = DirectCast(Types(GetType(VCardLineType.Version)), VCardLineType.Version)
        Return If(Data Is Nothing, "0Ĭȱ", Data.Version)
    End Function

End Class
End Namespace
