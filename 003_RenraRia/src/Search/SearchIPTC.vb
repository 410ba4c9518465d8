' Holds one IPTC search condition: a tag, a find mode, a link that combines it with other
' conditions, a compare method, and a search definition object built from the user's text. The
' Value setter does most of the work. It picks a parser by tag and turns time expressions, date
' expressions, urgency words, subject codes or plain text into a definition object. On any parse
' error it shows a message box, sets the Failed flag and leaves no definition. Test passes
' matching to that definition, inverting it or checking for emptiness as the find mode says. Save
' and Load turn the settings into a '}'-separated line and back, and Load assigns tag, find mode,
' link and compare before Value because the Value parser reads them.
Imports Search.SearchMaster

Namespace Search
    ''' <summary>
    ''' Being a Structure, an instance is a value: assigning it or returning Me hands out a copy, so
    ''' settings changed on one variable do not reach another.
    ''' </summary>
    Public Structure SearchIPTC
        Implements SearchListItem
        ''' <summary>
        ''' Tag that selects which parser the Value setter uses; it is set through Variable and must
        ''' be in place before Value is assigned.
        ''' </summary>
        Private mv_IPTCTag As IPTCApplicationTag
        ''' <summary>
        ''' Built only by the Value setter; Nothing until Value succeeds and again after any parse
        ''' error, which is what IsEmpty reports.
        ''' </summary>
        Private mv_SearchDefinition As SearchDefinition
        ''' <summary>
        ''' Set to True by every Catch block in the Value setter; nothing in this structure resets
        ''' it to False, so it stays True after a later successful parse.
        ''' </summary>
        Private mv_bError As Boolean
        ''' <summary>
        ''' Handed to FullString or TileString only for tags without their own parser, and read at
        ''' the moment Value is assigned.
        ''' </summary>
        Private mv_Compare As CompareMethod
        ''' <summary>
        ''' Defaults to OR when it is still at the enum's zero value the first time Variable or
        ''' Value is set.
        ''' </summary>
        Public mv_Link As SearchBoolean
        ''' <summary>
        ''' Read by the Value setter, where Empty skips parsing, and by Test; it defaults to
        ''' SearchFind.True in the same way as mv_Link.
        ''' </summary>
        Public mv_FindIt As SearchFind

        ''' <summary>
        ''' Exposes the parsed definition, which is Nothing whenever IsEmpty is True.
        ''' </summary>
        Public ReadOnly Property SearchDefinition As SearchDefinition Implements SearchListItem.SearchDefinition
            Get
                Return mv_SearchDefinition
            End Get
        End Property

        ''' <summary>
        ''' True before Value has produced a definition and after a failed parse; a FindIt of Empty
        ''' yields a SearchEmpty object, so the item is not empty then.
        ''' </summary>
        Public Function IsEmpty() As Boolean Implements SearchListItem.IsEmpty
            Return mv_SearchDefinition Is Nothing
        End Function

        Public Property Variable As String Implements SearchListItem.Variable
            Get
                Return mv_IPTCTag.ToString
            End Get
            Set(value As String)
                ' Enum.Parse is case-sensitive here and throws ArgumentException for an unknown
                ' name, which this setter does not catch; it also accepts a numeric string.
                mv_IPTCTag = [Enum].Parse(GetType(IPTCApplicationTag), value)
                ' The defaults only fill values still at zero, so a link or find mode set earlier
                ' survives; Load overwrites both right after calling this.
                If mv_Link = Nothing Then mv_Link = SearchBoolean.OR
                If mv_FindIt = Nothing Then mv_FindIt = SearchFind.True
            End Set
        End Property

        Public Property Value As String
            Get
                ' An item without a definition reports an empty string rather than throwing.
                If mv_SearchDefinition Is Nothing Then Return ""
                Return mv_SearchDefinition.Value
            End Get
            Set(Value As String)
                ' Repeats the Variable defaults so the parser still has a link and a find mode if
                ' Value is assigned first.
                If mv_Link = Nothing Then mv_Link = SearchBoolean.OR
                If mv_FindIt = Nothing Then mv_FindIt = SearchFind.True
                ' An Empty find mode ignores the text entirely: the definition only has to exist,
                ' and Test checks the property itself for emptiness.
                If mv_FindIt = SearchFind.Empty Then
                    mv_SearchDefinition = New SearchEmpty
                    Exit Property
                End If
                ' Each tag group below parses in its own Try block and ends with Exit Property;
                ' tags with no group of their own, including the listed empty Case arms, fall
                ' through to the generic text search after End Select.
                Select Case mv_IPTCTag
                    Case IPTCApplicationTag.ReleaseTime, IPTCApplicationTag.ExpirationTime, IPTCApplicationTag.TimeCreated,
                        IPTCApplicationTag.DigitalCreationTime
                        Try
                            ' IsNullOrEmpty is tested first so that Trim is never called on
                            ' Nothing.
                            If String.IsNullOrEmpty(Value) OrElse Value.Trim.Length = 0 Then
                                Throw New ApplicationException(ResourceString(ResourceIndex.ValueMissing))
                            End If
                            ' A '<' marks a component search written as name<number, such as
                            ' hour<14, where the left side picks the time component and the right
                            ' side gives its number.
                            If Value.Contains("<") Then
                                Dim result As String() = Value.Split("<"c)
                                If IsNumeric(result(1)) Then
                                    ' A one-character left side is matched case-sensitively
                                    ' against the short codes, while longer names are lowercased
                                    ' first, so 'Hour' and 'HOUR' both work but 'I' is rejected
                                    ' with a casing message.
                                    Select Case result(0).Trim.Length
                                        Case 1
                                            'Hour, Minute,Second, gmt-hour
                                            'i l r f F no
                                            Select Case result(0).Trim()
                                                Case "i"
                                                    mv_SearchDefinition = New IPTCHour(CInt(result(1)))
                                                Case "l"
                                                    mv_SearchDefinition = New IPTCMinute(CInt(result(1)))
                                                Case "r"
                                                    mv_SearchDefinition = New IPTCSecond(CInt(result(1)))
                                                ' Both cases of the GMT code are accepted, unlike
                                                ' the other three letters, whose capitals raise
                                                ' VariableCasing.
                                                Case "f", "F"
                                                    mv_SearchDefinition = New IPTCGMT(CInt(result(1)))
                                                Case "I", "L", "R"
                                                    Throw New ApplicationException(ResourceString(ResourceIndex.VariableCasing))
                                                Case Else
                                                    Throw New ApplicationException(ResourceString(ResourceIndex.VariableNotExist))
                                            End Select
                                        Case Else
                                            ' English and German component names are accepted; the
                                            ' GMT offset has only the German spelling here.
                                            Select Case result(0).Trim.ToLower
                                                Case "hour", "stunde"
                                                    mv_SearchDefinition = New IPTCHour(CInt(result(1)))
                                                Case "minute"
                                                    mv_SearchDefinition = New IPTCMinute(CInt(result(1)))
                                                Case "second", "sekunde"
                                                    mv_SearchDefinition = New IPTCSecond(CInt(result(1)))
                                                Case "gmt-stunde"
                                                    mv_SearchDefinition = New IPTCGMT(CInt(result(1)))
                                                Case Else
                                                    Throw New ApplicationException(ResourceString(ResourceIndex.VariableNotExist))
                                            End Select
                                    End Select
                                    ' Leaves the Try so the date-time branch below is skipped;
                                    ' control then reaches the Exit Property after End Try.
                                    Exit Try
                                Else
                                    ' A non-numeric right side is allowed only for the GMT
                                    ' component, where it must be an offset written as hh:mm.
                                    Select Case result(0).Trim.ToLower
                                        Case "f", "gmt-stunde"
                                            'gmt-hour
                                            Dim sValue As String
                                            ' Example: 'f<+05:30' trims to '+05:30', loses the
                                            ' sign to become '05:30', passes the colon check at
                                            ' index 2 and ends up as '0530'.
                                            sValue = result(1).Trim
                                            sValue = sValue.TrimStart("-"c)
                                            sValue = sValue.TrimStart("+"c)
                                            'remove the defining signs
                                            Select Case sValue.Length
                                                Case 5
                                                    If sValue.IndexOf(":"c) <> 2 Then
                                                        Throw New ApplicationException(ResourceString(ResourceIndex.WrongGMTFormat))
                                                    End If
                                                    sValue = sValue.Substring(0, 2) & sValue.Substring(3, 2)
                                                Case Else
                                                    Throw New ApplicationException(ResourceString(ResourceIndex.WrongGMTFormat))
                                            End Select
                                            ' Catches non-digits such as '0a:30' that passed the
                                            ' length and colon checks.
                                            If Not IsNumeric(sValue) Then
                                                Throw New ApplicationException(ResourceString(ResourceIndex.ValueIsNotNumber))
                                            End If
                                            ' The prefix depends on the first character of the
                                            ' trimmed right side; for '+05:30' that is '+', so the
                                            ' definition receives '*0530'.
                                            If result(1).Trim.Substring(0, 1) = "," Then
                                                sValue = "," & sValue
                                            Else
                                                sValue = "*" & sValue
                                            End If
                                            mv_SearchDefinition = New IPTCGMT(sValue)
                                        Case Else
                                            Throw New ApplicationException(ResourceString(ResourceIndex.ValueIsNotNumber))
                                    End Select
                                End If
                            Else
                                'no conditional sign and simple search
                                Dim Region As String = ""
                                Dim compareTime As DateTime
                                ' Parentheses select the full date-time form: the text inside is
                                ' split on '-', '*' or ','; the first part is read as a date and
                                ' time, and the second as an offset of hh or hh:mm.
                                If Value.Contains(")") Then
                                    Value = Value.Trim.Replace(")", "").Replace("(", "")
                                    Dim StrArr As String() = Value.Split({"-", "*", ","}, StringSplitOptions.None)
                                    ' TimeValue and DateValue read the same text; the hour, minute
                                    ' and second of the time are added to the date, so compareTime
                                    ' carries both.
                                    Dim dCompare As DateTime = TimeValue(StrArr(0))
                                    Dim _d As DateTime = DateValue(StrArr(0))
                                    Dim dCompare2 As DateTime = _d.AddHours(dCompare.Hour)
                                    dCompare2 = dCompare2.AddMinutes(dCompare.Minute)
                                    compareTime = dCompare2.AddSeconds(dCompare.Second)

                                    ' With only one part the region stays empty and the definition
                                    ' gets no offset.
                                    Select Case StrArr.Length
                                        Case Is > 1
                                            'hh:mm
                                            If StrArr(1).Trim.Length = 0 Then
                                                Region = "*"
                                                Exit Select
                                            End If
                                            Dim StrArrSub As String() = StrArr(1).Split(":"c)

                                            If IsNumeric(StrArrSub(0)) Then
                                                Dim Val As Integer
                                                Val = StrArrSub(0)
                                                ' Hours from -23 to 23 are accepted, judged by
                                                ' absolute value, and are written with two digits.
                                                Select Case Math.Abs(Val)
                                                    Case < 24
                                                        Region = Format(Val, "00")
                                                    Case Else
                                                        Throw New ApplicationException("IPTC: " &
                                                                                   ResourceString(ResourceIndex.ValueNotValid))
                                                End Select
                                            Else
                                                Throw New ApplicationException("IPTC: " &
                                                                               ResourceString(ResourceIndex.ValueIsNotNumber))

                                            End If
                                            'Minute
                                            If StrArrSub.Length > 1 Then
                                                If IsNumeric(StrArrSub(1)) Then
                                                    Dim Val As Integer
                                                    Val = StrArrSub(1)
                                                    ' Minutes are limited to quarter hours; any other
                                                    ' value raises ValueNotValid.
                                                    Select Case Val
                                                        Case 0, 15, 30, 45
                                                            Region = Region & Format(Val, "00")
                                                        Case Else
                                                            Throw New ApplicationException("IPTC: " &
                                                                                   ResourceString(ResourceIndex.ValueNotValid))

                                                    End Select
                                                Else
                                                    Throw New ApplicationException("IPTC: " &
                                                                                   ResourceString(ResourceIndex.ValueIsNotNumber))

                                                End If
                                            Else
                                                ' A missing minute part counts as 00.
                                                Region = Region & "00"
                                            End If
                                            ' Worked example: '(12:00:00*02:30)' splits into
                                            ' '12:00:00' and '02:30'; Region builds '02' and then
                                            ' '0230', and because it is four characters long it
                                            ' becomes '*0230'.
                                            If Region.Length < 5 Then
                                                Region = "*" & Region
                                            End If
                                    End Select
                                Else
                                    'region of IPTCTime
                                    Dim StrArrTime As String()
                                    Dim RegionSign As String
                                    ' Without parentheses the text must be compact: a six-digit
                                    ' hhmmss time and a four-digit hhmm offset, split on '+' when
                                    ' the text contains '*' and on '-' when it contains ','; that
                                    ' marker becomes the region's first character.
                                    If Value.Contains("*") Then
                                        StrArrTime = Value.Trim.Split("+"c)
                                        RegionSign = "*"
                                    ElseIf Value.Contains(",") Then
                                        StrArrTime = Value.Trim.Split("-"c)
                                        RegionSign = ","
                                    Else
                                        Throw New ApplicationException(ResourceString(ResourceIndex.InValidIPTCTime))
                                    End If
                                    ' Indexing StrArrTime(1) throws when the split found no
                                    ' separator; that exception reaches the Catch like the
                                    ' explicit ones.
                                    StrArrTime(0) = StrArrTime(0).Trim
                                    StrArrTime(1) = StrArrTime(1).Trim
                                    Select Case StrArrTime(0).Length
                                        Case 6
                                            If Not IsNumeric(StrArrTime(0)) Then
                                                Throw New ApplicationException(ResourceString(ResourceIndex.InValidIPTCTime))
                                            End If
                                            Select Case StrArrTime(1).Length
                                                Case 4
                                                    If Not IsNumeric(StrArrTime(1)) Then
                                                        Throw New ApplicationException(ResourceString(ResourceIndex.InValidIPTCTime))
                                                    End If
                                                    ' TimeSerial takes the six digits as hour, minute
                                                    ' and second; its string arguments are converted to
                                                    ' numbers implicitly.
                                                    compareTime = TimeSerial(StrArrTime(0).Substring(0, 2),
                                                                           StrArrTime(0).Substring(2, 2),
                                                                           StrArrTime(0).Substring(4, 2))
                                                    ' Offset hours above 23 are rejected, and the offset
                                                    ' minutes may only be 00 or 15.
                                                    If CInt(StrArrTime(1).Substring(0, 2)) > 23 Then
                                                        Throw New ApplicationException(ResourceString(ResourceIndex.InValidIPTCTime))
                                                    End If
                                                    Select Case StrArrTime(1).Substring(2, 2)
                                                        Case "00"
                                                        Case "15"
                                                        Case Else
                                                            Throw New ApplicationException(ResourceString(ResourceIndex.InValidIPTCTime))
                                                    End Select
                                                    ' The region is the marker followed by the four
                                                    ' offset digits, for example '*0200' for marker '*'
                                                    ' and offset '0200'.
                                                    Region = RegionSign & StrArrTime(1)
                                                Case Else
                                                    Throw New ApplicationException(ResourceString(ResourceIndex.InValidIPTCTime))
                                            End Select
                                        Case Else
                                            Throw New ApplicationException(ResourceString(ResourceIndex.InValidIPTCTime))
                                    End Select
                                End If
                                ' Both the parenthesised and the compact form end here with a
                                ' compare time and a region string.
                                mv_SearchDefinition = New IPTCTime(compareTime, Region)
                            End If
                        Catch ex As Exception
                            ' The dialog shows the input together with the exception text; in the
                            ' parenthesised branch the input shown has already had its parentheses
                            ' removed, since that branch reassigns Value.
                            RenraRia.MessageBox.Message.Show(
                        String.Format(ResourceString(ResourceIndex.MsgErrorSearchIPTCTime), Environment.NewLine,
                                      Value,
                                      ex.Message), "",
                                      RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok,
                                      RenraRia.MessageBox.eButton.None, "")
                            ' Flags the item as failed and drops any definition, so IsEmpty
                            ' becomes True.
                            mv_bError = True
                            mv_SearchDefinition = Nothing
                        End Try
                        ' Skips the generic text search that follows the Select.
                        Exit Property
                    Case IPTCApplicationTag.ReleaseDate, IPTCApplicationTag.ExpirationDate, IPTCApplicationTag.ReferenceDate,
                        IPTCApplicationTag.DateCreated, IPTCApplicationTag.DigitalCreationDate
                        Try
                            If String.IsNullOrEmpty(Value) OrElse Value.Trim.Length = 0 Then
                                Throw New ApplicationException(ResourceString(ResourceIndex.ValueMissing))
                            End If
                            ' A component search as for times: a letter code or a name, then '<'
                            ' and a number for year, month or day.
                            If Value.Contains("<") Then
                                Dim resul As String() = Split(Value, "<")
                                resul(0) = resul(0).Trim
                                ' The number is checked before the name, so 'year<abc' reports
                                ' ValueIsNotNumber rather than a name error.
                                If IsNumeric(resul(1)) Then
                                    'okay
                                Else
                                    Throw New ApplicationException(ResourceString(ResourceIndex.ValueIsNotNumber))
                                End If
                                ' Single letters are case-sensitive and only the capitals are
                                ' accepted; longer names, English or German, are lowercased before
                                ' matching.
                                Select Case resul(0).Length
                                    Case 1
                                        Select Case resul(0).Trim
                                            Case "K", "X" 'year
                                                mv_SearchDefinition = New IPTCYear(CInt(resul(1)))
                                            Case "L" 'Month
                                                mv_SearchDefinition = New IPTCMonth(CInt(resul(1)))
                                            Case "U", "E" 'day
                                                mv_SearchDefinition = New IPTCDay(CInt(resul(1)))
                                            Case "k", "x", "l", "u", "e"
                                                Throw New ApplicationException(ResourceString(ResourceIndex.VariableCasing))
                                            Case Else
                                                Throw New ApplicationException(ResourceString(ResourceIndex.VariableNotExist))
                                        End Select
                                    Case Else
                                        Select Case resul(0).ToLower
                                            Case "jahr", "year" 'year
                                                mv_SearchDefinition = New IPTCYear(CInt(resul(1)))
                                            Case "monat", "month" 'Month
                                                mv_SearchDefinition = New IPTCMonth(CInt(resul(1)))
                                            Case "tag", "day" 'day
                                                mv_SearchDefinition = New IPTCDay(CInt(resul(1)))
                                            Case Else
                                                Throw New ApplicationException(ResourceString(ResourceIndex.VariableNotExist))
                                        End Select
                                End Select
                            Else
                                ' An eight-character numeric string without '/' is passed on as
                                ' text; anything else must be parsable by DateValue, which follows
                                ' the current culture, and a failure lands in the Catch.
                                If Value.Trim.Length = 8 AndAlso Not Value.Contains("/") AndAlso
                                    IsNumeric(Value) Then
                                    'Zusammengedrngt
                                    mv_SearchDefinition = New IPTCDate(Value.Trim())
                                Else
                                    mv_SearchDefinition = New IPTCDate(DateValue(Value))
                                End If
                            End If
                        Catch ex As Exception
                            RenraRia.MessageBox.Message.Show(
                            String.Format(ResourceString(ResourceIndex.MsgErrorSearchIPTCDate), Environment.NewLine,
                                          Value,
                                          ex.Message), "",
                                          RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok,
                                          RenraRia.MessageBox.eButton.None, "")
                            mv_bError = True
                            mv_SearchDefinition = Nothing
                        End Try
                        Exit Property
                    Case IPTCApplicationTag.Urgency
                        Try
                            ' Trim on Nothing throws a NullReferenceException, which the Catch
                            ' reports and flags as failed.
                            Value = Value.Trim
                            If String.IsNullOrEmpty(Value) Then
                                Throw New ApplicationException(ResourceString(ResourceIndex.ValueMissing))
                            End If
                            ' A single digit from 1 to 8 is taken as it is, so '5' becomes
                            ' FullString '5'; 0 and 9 are refused when typed as digits, while '12'
                            ' or '-1' are two characters long and fall through to the word list,
                            ' which rejects them.
                            If Value.Length = 1 And IsNumeric(Value) Then
                                Select Case CInt(Value)
                                    Case 0, 9
                                        Throw New ApplicationException(ResourceString(ResourceIndex.ValueNotValid))
                                    Case Else
                                        mv_SearchDefinition = New FullString(Value, CompareMethod.Text)
                                        Exit Try
                                End Select
                            End If
                            ' German urgency words map to fixed digit strings, including 0 and 9;
                            ' case is ignored because the value is lowercased.
                            Select Case Value.ToLower
                                Case "hoch"
                                    mv_SearchDefinition = New FullString("0", CompareMethod.Text)
                                Case "gering"
                                    mv_SearchDefinition = New FullString("3", CompareMethod.Text)
                                Case "normal"
                                    mv_SearchDefinition = New FullString("4", CompareMethod.Text)
                                Case "benutzerdefiniert"
                                    mv_SearchDefinition = New FullString("6", CompareMethod.Text)
                                Case "keine"
                                    mv_SearchDefinition = New FullString("9", CompareMethod.Text)
                                Case Else
                                    Throw New ApplicationException(ResourceString(ResourceIndex.ValueNotValid))
                            End Select
                        Catch ex As Exception
                            RenraRia.MessageBox.Message.Show(
                                                    String.Format(ResourceString(ResourceIndex.MsgErrorSearchUrgency),
                                                                  Environment.NewLine,
                                                                  Value,
                                                                  ex.Message), "",
                                                                  RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok,
                                                                  RenraRia.MessageBox.eButton.None, "")
                            mv_bError = True
                            mv_SearchDefinition = Nothing
                        End Try
                        Exit Property
                    Case IPTCApplicationTag.SubjectReference
                        Try
                            Value = Value.Trim
                            ' A numeric value becomes 'L' plus its integer form, so '0042' gives
                            ' 'L42'; ToString with an empty format uses the general format.
                            If IsNumeric(Value) Then
                                mv_SearchDefinition = New IPTCSubjectCodes("L" & CInt(Value).ToString(""))
                            Else
                                ' With both '+' and ';' present the text is a pattern: the part
                                ' before the first ':' must be 1 to 32 characters, and the next
                                ' ':'-separated part must be numeric once '+' and '!' are removed;
                                ' the whole text is kept for IPTCSubjectCodesVariable.
                                If Value.Contains("+") AndAlso Value.Contains(";") Then
                                    Dim result As String() = Value.Split(":"c)
                                    result(0) = result(0).Trim
                                    If result(0).Length < 1 OrElse result(0).Length > 32 Then
                                        Throw New ApplicationException(ResourceString(ResourceIndex.InvalidIPRLength))
                                    End If
                                    If Not IsNumeric(result(1).Replace("+", "").Replace("!", "")) Then
                                        Throw New ApplicationException(ResourceString(ResourceIndex.CodeNotNumeric))
                                    End If
                                    mv_SearchDefinition = New IPTCSubjectCodesVariable(Value)
                                Else
                                    ' Otherwise a ';' is required and the text is split on ':';
                                    ' without a ':', reading result(1) throws and the Catch
                                    ' reports it.
                                    If Not Value.Contains(";") Then
                                        Throw New ApplicationException(ResourceString(ResourceIndex.ValueNotValid))
                                    End If
                                    Dim result As String() = Value.Split(":"c)
                                    result(0) = result(0).Trim
                                    If result(0).Length < 1 OrElse result(0).Length > 32 Then
                                        Throw New ApplicationException(ResourceString(ResourceIndex.InvalidIPRLength))
                                    End If
                                    If Not IsNumeric(result(1)) Then
                                        Throw New ApplicationException(ResourceString(ResourceIndex.CodeNotNumeric))
                                    End If
                                    ' The code is normalised through CInt, so a second part
                                    ' '00100' is stored as '100', after the first part and a ';'.
                                    mv_SearchDefinition = New IPTCSubjectCodes(result(0) & ";" & CInt(result(1)).ToString(""))
                                End If
                            End If


                        Catch ex As Exception
                            RenraRia.MessageBox.Message.Show(
                                                    String.Format(ResourceString(ResourceIndex.MsgErrorSearchIPTCSubjectReference), Environment.NewLine,
                                                                  Value,
                                                                  ex.Message), "",
                                                                  RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok,
                                                                  RenraRia.MessageBox.eButton.None, "")
                            mv_bError = True
                            mv_SearchDefinition = Nothing

                            Exit Try
                        End Try
                        Exit Property

                    ' These tags have no parser of their own; their empty arms leave the Select
                    ' and reach the generic search below, as every unlisted tag does.
                    Case IPTCApplicationTag.Category

                    Case IPTCApplicationTag.SupplementalCategories

                    Case IPTCApplicationTag.FixtureIdentifier

                    Case IPTCApplicationTag.Keywords

                    Case IPTCApplicationTag.ContentLocationCode

                    Case IPTCApplicationTag.ContentLocationName

                    Case IPTCApplicationTag.SpecialInstructions

                    Case IPTCApplicationTag.ActionAdvised

                    Case IPTCApplicationTag.ReferenceService

                    Case IPTCApplicationTag.ReferenceNumber

                End Select

                ' Generic text search: a '+' in the text selects TileString, otherwise FullString,
                ' both with the current compare method; a Nothing value throws on Contains and is
                ' reported by the Catch.
                Try
                    If Value.Contains("+") Then
                        mv_SearchDefinition = New TileString(Value, mv_Compare)
                    Else
                        mv_SearchDefinition = New FullString(Value, mv_Compare)
                    End If

                Catch ex As Exception
                    RenraRia.MessageBox.Message.Show(
                String.Format(ResourceString(ResourceIndex.MsgErrorSearchElse), Environment.NewLine,
                              Value,
                              ex.Message), "",
                              RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok,
                              RenraRia.MessageBox.eButton.None, "")
                    mv_bError = True
                    mv_SearchDefinition = Nothing
                End Try

                Return
            End Set
        End Property

        ''' <summary>
        ''' Typed access to the same tag that Variable exposes as text.
        ''' </summary>
        Public ReadOnly Property IPTCTag As IPTCApplicationTag
            Get
                Return mv_IPTCTag
            End Get
        End Property

        Public Function IPTCVariable() As String Implements SearchListItem.IPTCVariable
            Return mv_IPTCTag.ToString
        End Function

        ''' <summary>
        ''' Of the seven capability flags shown here, only IPTCRead returns True; the Exif, XMP and
        ''' all write flags return False.
        ''' </summary>
        Public Function ExifRead() As Boolean Implements SearchListItem.ExifRead

            Return False
        End Function

        Public Function ExifWrite() As Boolean Implements SearchListItem.ExifWrite

            Return False
        End Function

        Public Function IPTCRead() As Boolean Implements SearchListItem.IPTCRead

            Return True
        End Function

        Public Function IPTCWrite() As Boolean Implements SearchListItem.IPTCWrite

            Return False
        End Function

        Public Function XMPRead() As Boolean Implements SearchListItem.XMPRead

            Return False
        End Function

        Public Function XMPWrite() As Boolean Implements SearchListItem.XMPWrite

            Return False
        End Function

        Public Function Write() As Boolean Implements SearchListItem.Write

            Return False
        End Function

        ''' <summary>
        ''' Liest einen Eintrag, wie ihn Save schreibt: Tag}Finden}Verknüpfung}Vergleich}Wert, mit einem leeren
        ''' ersten Feld steht der Wert als Text, sonst als Base64 (UTF-8).
        ''' </summary>
        Public Function Load(ByVal Item As String) As Batch.BatchListItem Implements Batch.BatchListItem.Load
            ' Empty or Nothing input returns Nothing without changing the item.
            If String.IsNullOrEmpty(Item) Then Return Nothing
            ' A leading '}' marks the plain form that Save writes for values passing
            ' IsCharSetASCII7; the marker is stripped before splitting.
            Dim Plain As Boolean = Item.StartsWith("}")
            ' The limit of five parts keeps any '}' inside the value in the last part.
            Dim Parts() As String = If(Plain, Item.Substring(1), Item).Split(New Char() {"}"c}, 5)
            If Parts.Length < 5 Then Return Nothing
            ' Order matters: the tag is set first because the Value setter picks its parser by
            ' tag, and FindIt and Compare are set before Value because it reads them; Enum.Parse
            ' failures here reach the caller.
            Variable = Parts(0)
            mv_FindIt = CType([Enum].Parse(GetType(SearchFind), Parts(1)), SearchFind)
            mv_Link = CType([Enum].Parse(GetType(SearchBoolean), Parts(2)), SearchBoolean)
            mv_Compare = CType([Enum].Parse(GetType(CompareMethod), Parts(3)), CompareMethod)
            ' The value is parsed again through the Value setter, so an invalid saved value shows
            ' the error dialog and sets Failed instead of throwing; a malformed Base64 field
            ' throws FormatException to the caller.
            Value = If(Plain, Parts(4), System.Text.Encoding.UTF8.GetString(System.Convert.FromBase64String(Parts(4))))
            ' Returning Me from a Structure boxes a copy of it into the interface type.
            Return Me
        End Function

        Public Function Save() As String Implements SearchListItem.Save
            ' Requires a definition, because its Value is read directly; for example, tag
            ' Keywords, find True, link OR, compare Text and value 'abc' give
            ' '}Keywords}True}OR}Text}abc'.
            If mv_SearchDefinition.Value.IsCharSetASCII7 Then
                Return "" & "}" & mv_IPTCTag.ToString & "}" & mv_FindIt.ToString & "}" & mv_Link.ToString & "}" &
                       mv_Compare.ToString & "}" & mv_SearchDefinition.Value
            End If
            ' A value failing the ASCII check has no leading '}' and is stored as Base64 of its
            ' UTF-8 bytes, which is how Load tells the two forms apart.
            Return "" & mv_IPTCTag.ToString & "}" & mv_FindIt.ToString & "}" & mv_Link.ToString & "}" &
                   mv_Compare.ToString & "}" & System.Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(mv_SearchDefinition.Value))
        End Function

        ''' <summary>
        ''' True once any Value assignment has failed; see mv_bError.
        ''' </summary>
        Public ReadOnly Property Failed As Boolean Implements SearchListItem.Failed
            Get
                Return mv_bError
            End Get
        End Property

        ''' <summary>
        ''' Display text made of the link, '!', the find mode, the tag, and either the definition's
        ''' text or the localized Empty label.
        ''' </summary>
        Public Overrides Function ToString() As String
            If mv_SearchDefinition Is Nothing Then
                Return mv_Link.ToString & "!" & mv_FindIt.ToString & "" & mv_IPTCTag.ToString & "" &
                    ResourceString(ResourceIndex.Empty)
            End If
            Return mv_Link.ToString & "!" & mv_FindIt.ToString & "" & mv_IPTCTag.ToString & "" & mv_SearchDefinition.toString
        End Function

        ''' <summary>
        ''' Changing the compare method does not rebuild the stored definition; it takes effect at
        ''' the next Value assignment, and only for tags handled by the generic text search.
        ''' </summary>
        Public Property Compare As CompareMethod Implements SearchListItem.Compare
            Get
                Return mv_Compare
            End Get
            Set(Value As CompareMethod)
                mv_Compare = Value
            End Set
        End Property

        Public ReadOnly Property MetaType As Batch.MetaType Implements SearchListItem.MetaType
            Get
                Return Batch.MetaType.IPTC
            End Get
        End Property

        ''' <summary>
        ''' Changing FindIt after Value does not rebuild the definition: switching to Empty keeps
        ''' the parsed definition, and switching away from Empty leaves a SearchEmpty object for
        ''' Test to call.
        ''' </summary>
        Public Property FindIt As SearchFind Implements SearchListItem.FindIt
            Get
                Return mv_FindIt
            End Get
            Set(Value As SearchFind)
                mv_FindIt = Value
            End Set
        End Property

        Public Property Link As SearchBoolean Implements SearchListItem.Link
            Get
                Return mv_Link
            End Get
            Set(Value As SearchBoolean)
                mv_Link = Value
            End Set
        End Property

        ''' <summary>
        ''' The True and False modes call the definition without a check, so they require one; Empty
        ''' mode looks only at the property and counts Nothing or a zero-length string as a hit, and
        ''' any other find mode returns False.
        ''' </summary>
        Public Function Test(Propertie As Object) As Boolean Implements SearchListItem.Test
            Select Case mv_FindIt
                Case SearchFind.True
                    Return mv_SearchDefinition.Test(Propertie)
                Case SearchFind.False
                    Return Not mv_SearchDefinition.Test(Propertie)
                Case SearchFind.Empty
                    Select Case True
                        Case Propertie Is Nothing
                            Return True
                        Case TypeOf Propertie Is String AndAlso CStr(Propertie).Length = 0
                            Return True
                    End Select
            End Select
            Return False
        End Function

        ''' <summary>
        ''' Display colours and list position kept for the SearchListItem interface; nothing in this
        ''' structure reads them.
        ''' </summary>
        Public Property BackColor As Color Implements SearchListItem.BackColor
        Public Property ForeColor As Color Implements SearchListItem.ForeColor
        Public Property SelectedBackColor As Color Implements SearchListItem.SelectedBackColor
        Public Property SelectedForeColor As Color Implements SearchListItem.SelectedForeColor
        Public Property Index As Integer Implements SearchListItem.Index
    End Structure
End Namespace
