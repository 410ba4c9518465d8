Imports RenraRia.Localization

Namespace INI

    Partial Public Class FileBase
        Implements ILocalizationResource

#Region "Constants"
        ''' <summary>
        ''' Parses single INI text lines into Key objects and formats Key objects back into text
        ''' lines for the partial FileBase class, and also holds its constants, the ResourceIndex
        ''' list, event delegate types and special-folder name strings. FromString builds an
        ''' instance from text through LoadFromMemory, which passes each line to SplitLine; JoinLine
        ''' does the reverse. Both depend on mv_lType: only the Standard type recognises trailing
        ''' ';' comments and quoted values, while other types keep the raw text after '='. SplitLine
        ''' uses ClearComment, which hands quoted values to BasicStr to remove the quotes and
        ''' collapse doubled quotes.
        ''' </summary>
        Private Const LITERAL_1 As String = ""
        Private Const LITERAL_2 As String = " Example Author"
        Private Const LITERAL_3 As String = "©2003-"
        Private Const LITERAL_4 As String = "[]=;"
        Private Const LITERAL_5 As String = "{"
        Private Const LITERAL_6 As String = "}"
        Private Const LITERAL_7 As String = "%"
        Private Const LITERAL_39 As String = "INI.FileBase"

        ''' <summary>
        ''' Positions in the _Resources string array. SetCultureData stores each localized text at
        ''' the index CInt(member), so code elsewhere reads, for example, _Resources(8) for
        ''' ErrorOneInstance. Adding or reordering members shifts every index, and the built-in
        ''' resource tables hold one entry per member in this order.
        ''' </summary>
        Public Enum ResourceIndex
            Copyright
            Version
            ErrorSectionNotSelected
            ErrorNoWriteMode
            ErrorFileWriting
            ErrorFileCantOpen
            ErrorBackupNotCreated
            ErrorFileNotExist
            ErrorOneInstance
            ErrorUnknownFileType
            ErrorSectionNotFound
            ErrorSpecialShellFolder
            ErrorPathCantResolved
            ErrorPlaceholderCantDetermined
            ErrorRegistryKeyNotExists
            ErrorPlaceholderUnknown
            ErrorWhileCoding
            MessageErrorFileWriting
            MessageTryAgain
            ErrorSectionIndexLower0
            ErrorSectionIndexGreaterCount
            ErrorSectionNameEmpty
            ErrorSectionIndexOutOfRange
            ErrorCodeLength
            ErrorSecurityBreakAccess
            ErrorMessageInvalidLiterals
            AskRetry
            ErrorSectionAlreadyExists
            AskOverride
        End Enum
#End Region 'Constants

#Region "Variables"
#End Region 'Variables

#Region "Methods"
        ''' <summary>
        ''' Provides fast way to load an INI file content from string
        ''' </summary>
        ''' <param name="input">String whoch will be loaded</param>
        ''' <returns>The FileBase object</returns>
        Public Shared Function FromString(input As String) As FileBase
            ' The text is parsed without touching the file system; LoadFromMemory replaces any
            ' sections and makes the first one active.
            Dim obj As New FileBase()
            obj.LoadFromMemory(input)
            Return obj
        End Function

        ''' <summary>
        ''' Turns one raw line into a Key. A comment line sets Name to ';' or 'rem '. A line without
        ''' '=' sets only the value. Otherwise Name is the text left of the first '=' and the value
        ''' is the text to its right, with a trailing ';' comment split off for Standard files.
        ''' </summary>
        Protected Overridable Function SplitLine(Line As String) As Key
            Dim k As New Key()
            ' Any exception during parsing is swallowed and the Key built so far is returned, so a
            ' malformed line never stops a load.
            Try
                Dim l As Integer
                Line = Microsoft.VisualBasic.Trim(Line)
                ' The Do loop runs at most once, and each Exit Do acts as an early return for one
                ' line shape. A blank line skips the loop and yields an empty Key.
                Do While Not String.IsNullOrEmpty(Line)
                    If Line.StartsWith(";") Then
                        k.Name = ";"
                        k.Comment = Line.Substring(1)
                        Exit Do
                    ElseIf Line.StartsWith("rem ", StringComparison.OrdinalIgnoreCase) Then
                        k.Name = Line.Substring(0, 4)
                        k.Comment = Line.Substring(4)
                        Exit Do
                    ElseIf Not Line.Contains("=") Then
                        Select Case mv_lType
                            Case Typ.Standard
                                k._Value = ClearComment(Line)
                                If Line.StartsWith("""") Then
                                    ' The raw text of a quoted value is two characters longer than
                                    ' the unquoted value, so the ';' search starts past the
                                    ' closing quote. For '"a;b" ;x' the value is a;b (length 3),
                                    ' the search from index 5 finds ';' at 6, and Comment becomes
                                    ' x.
                                    l = Line.IndexOf(";"c, k._Value.Length + 2)
                                Else
                                    l = Line.IndexOf(";"c, k._Value.Length)
                                End If
                                ' Only a ';' at or after the end of the value starts a comment;
                                ' when no ';' is found, l is -1 and Comment stays unset.
                                If l > 0 AndAlso l > k.Value.Length - 1 Then
                                    k.Comment = Line.Substring(l + 1)
                                End If
                            Case Else
                                k._Value = Line
                        End Select
                        Exit Do
                    End If
                    ' l is the first '=', so any later '=' stays in the value: 'a=b=c' gives Name
                    ' a and value b=c.
                    l = Line.IndexOf("=")
                    Dim o As String = Line.Substring(0, l).Trim({" "c, ControlChars.Tab})
                    ' A left side containing a quote or a comma is not taken as a key name. The
                    ' whole trimmed line becomes the value and Name stays unset, so JoinLine
                    ' writes it back as a value-only line.
                    If o.Contains("""") OrElse o.Contains(",") Then
                        Line = Line.Trim({" "c, ControlChars.Tab})
                    Else
                        k.Name = o
                        Line = Line.Substring(l + 1).Trim({" "c, ControlChars.Tab})
                    End If
                    Select Case mv_lType
                        Case Typ.Standard
                            ' Example: 'Key = abc ;x' gives Name Key and Line 'abc ;x'.
                            ' ClearComment returns abc, the search from index 3 finds ';' at 4,
                            ' and Comment becomes x.
                            k._Value = ClearComment(Line)
                            If Line.StartsWith("""") Then
                                l = Line.IndexOf(";"c, k._Value.Length + 2)
                            Else
                                l = Line.IndexOf(";"c, k._Value.Length)
                            End If
                            If l > 0 AndAlso l > k.Value.Length - 1 Then
                                k.Comment = Line.Substring(l + 1)
                            End If
                        Case Else
                            ' Non-standard types store everything after '=' verbatim, including
                            ' any ';' text.
                            k._Value = Line
                    End Select
                    Exit Do
                Loop
            Catch ex As Exception

            End Try
            Return k
        End Function

        ''' <summary>
        ''' Rebuilds one text line from a Key as the counterpart of SplitLine. A Key with no Name
        ''' becomes a value-only line, a Name of ';' or 'rem ' becomes a comment line, and anything
        ''' else becomes Name=Value. For Standard files, values that SplitLine would misread are
        ''' quoted, with inner quotes doubled.
        ''' </summary>
        Protected Overridable Function JoinLine(k As Key) As String
            Dim o As New System.Text.StringBuilder()
            Dim l As Boolean
            l = False
            If String.IsNullOrEmpty(k.Name) Then
                o.Append(k._Value)
                Select Case mv_lType
                    Case Typ.Standard
                        ' Value-only lines are quoted only when they contain ';', which would
                        ' otherwise be read back as the start of a comment.
                        If o.ToString().Contains(";") Then
                            o.Replace("""", """""")
                            o.Insert(0, """")
                            o.Append("""")
                        End If
                        If Not String.IsNullOrEmpty(k.Comment) Then
                            ' Test if comment tabulator is exceed line legth
                            If o.Length < mv_lCommentTabulator - 1 Then
                                ' Pads the line so that the ';' of ' ;' lands at index
                                ' mv_lCommentTabulator. With a tabulator of 40, 'abc' (3 chars)
                                ' gets 36 spaces to reach 39 characters, and then ' ;' follows.
                                ' Lines already at or beyond that length get no padding.
                                o.Append(Strings.Space(mv_lCommentTabulator - o.Length - 1))
                            End If
                            o.Append(" ;" & k.Comment) ' add comments
                        End If
                End Select
            ElseIf k.Name.Equals(";") OrElse k.Name.Equals("rem ", StringComparison.OrdinalIgnoreCase) Then
                ' Comment lines are written as Name followed by Comment, which reproduces ';text'
                ' or 'rem text' exactly as SplitLine split it.
                o.Append(k.Name & k.Comment)
            Else
                Dim p As String
                Select Case mv_lType
                    Case Typ.Standard
                        o.Append(k._Value)
                        If o.Length > 0 Then
                            p = o.ToString()
                            ' Quoting is needed for a ';' or a quote, and for leading or trailing
                            ' spaces that the trimming in SplitLine would otherwise drop.
                            If p.Contains(";") OrElse p.Contains("""") OrElse p.StartsWith(" ") OrElse p.EndsWith(" ") Then l = True
                            p = Nothing
                        End If
                        If l Then
                            o.Replace("""", """""")
                            o.Insert(0, """")
                            o.Append("""")
                        End If
                        ' Make comments and section
                        o.Insert(0, k.Name & "=")
                        If Not String.IsNullOrEmpty(k.Comment) Then
                            ' Test if comment tabulator is exceed line legth
                            If o.Length < mv_lCommentTabulator - 1 Then
                                ' The same column padding applies here, counted over the whole
                                ' line including the 'Name=' prefix.
                                o.Append(Strings.Space(mv_lCommentTabulator - o.Length - 1))
                            End If
                            o.Append(" ;" & k.Comment) ' Add comments
                        End If
                    Case Else
                        ' Other types write Name=Value raw, with no quoting, and do not write the
                        ' Comment.
                        o.Append(k.Name & "=" & k._Value) ' add name
                End Select
            End If
            Return o.ToString()
        End Function

        ''' <summary>
        ''' Returns a value without its trailing comment. Quoted text goes to BasicStr; otherwise
        ''' the text is cut at the first ';' and trailing spaces and tabs are trimmed, so 'abc ;x'
        ''' gives 'abc'. Leading whitespace is kept, because SplitLine trims it beforehand.
        ''' </summary>
        Protected Overridable Function ClearComment(Text As String) As String
            If Text.StartsWith("""") Then Return BasicStr(Text)
            If Text.Contains(";") Then
                Return Text.Substring(0, Text.IndexOf(";"c)).TrimEnd({" "c, ControlChars.Tab})
            Else
                Return Text.TrimEnd({" "c, ControlChars.Tab})
            End If
        End Function

        ''' <summary>
        ''' Removes the quotes from text that starts with '"', using 1-based VB positions. If the
        ''' text contains doubled quotes, it finds the closing quote that is not part of a pair and
        ''' turns each pair into one quote. Otherwise it takes everything up to the next quote.
        ''' Anything after the closing quote, such as a comment, is dropped.
        ''' </summary>
        Protected Overridable Function BasicStr(Text As String) As String
            Dim l, m As Integer
            ' Searches for a doubled quote from position 2, after the opening quote.
            l = Microsoft.VisualBasic.InStr(2, Text, """""")
            If l > 0 Then
                ' The two padding spaces keep the Mid lookahead at m+1 inside the string when a
                ' quote is the last character.
                Text += "  "
                l = 2
                Do
                    ' Trace for '"a""b" ;c': the quote at 3 is followed by another quote, so
                    ' scanning resumes at 5. The quote at 6 is followed by a space, so m = 6 and
                    ' Mid(Text, 2, 4) yields a""b.
                    m = InStr(l, Text, """")
                    If m <> 0 AndAlso Mid(Text, m + 1, 1) = """" Then
                        l = m + 2
                    Else
                        Exit Do
                    End If
                Loop
                ' If no unpaired closing quote is found, m becomes the length before padding.
                If m = 0 Then m = Text.Length - 2
                Text = Microsoft.VisualBasic.Mid(Text, 2, m - 2)
                ' A run of three or four quote characters reduces to two quote characters.
                If Text = """""""""" OrElse Text = """""""" Then
                    Text = """"""
                Else
                    l = InStr(Text, """""")
                    ' Each pair collapses to one quote, and the next search starts after the kept
                    ' quote, so a""b becomes a"b.
                    Do While l > 0
                        Text = Microsoft.VisualBasic.Left(Text, l) & Microsoft.VisualBasic.Mid(Text, l + 2)
                        l = Microsoft.VisualBasic.InStr(l + 1, Text, """""")
                    Loop
                End If
            Else
                ' Without doubled quotes, the value ends at the next quote. If there is none (m =
                ' 0), m = Length + 1 makes Mid take the whole rest, so '"abc' gives abc.
                m = InStr(2, Text, """")
                If m = 0 Then m = Text.Length + 1
                Text = Microsoft.VisualBasic.Mid(Text, 2, m - 2)
            End If
            Return Text
        End Function
#End Region 'Methods

    End Class

#Region "Events"

    Partial Public Class FileBase

#Region "SectionNotFound"
        ''' <summary>
        ''' Handler signature used by the FileBase notifications; it passes the raising FileBase and
        ''' an INIEventArgs that describes the action.
        ''' </summary>
        Public Delegate Sub SectionNotFoundEventHandler(sender As FileBase, e As INIEventArgs)
#End Region 'SectionNotFound

#Region "Modified"
        Public Delegate Sub ModifiedEventHandler(sender As FileBase, e As INIEventArgs)
#End Region 'Modifieed

#Region "AutoSaveModified"
        Public Delegate Sub AutoSaveModifiedEventHandler(sender As FileBase, e As INIEventArgs)
#End Region 'AutoSaveModified

#Region "AutoSaveIntervalModified"
        Public Delegate Sub AutoSaveIntervalModifiedEventHandler(sender As FileBase, e As INIEventArgs)
#End Region 'AutoSaveIntervalModified

#Region "AutoLoadModified"
        Public Delegate Sub AutoLoadModifiedEventHandler(sender As FileBase, e As INIEventArgs)
#End Region 'AutoLoadModified

#Region "AutoLoaded"
        Public Delegate Sub AutoLoadedEventHandler(sender As FileBase, e As INIEventArgs)
#End Region 'AutoLoaded

    End Class

#End Region 'Events

#Region "Special folder"

    Partial Public Class FileBase

        ''' <summary>
        ''' Each field's value is identical to its field name, so callers can pass either the field
        ''' or the same literal text.
        ''' </summary>
        Public Class SpecialFolderNames
            Public Shared ReadOnly MyDocuments As String = "MyDocuments"
            Public Shared ReadOnly Desktop As String = "Desktop"
            Public Shared ReadOnly DesktopDirectory As String = "DesktopDirectory"
            Public Shared ReadOnly MyPictures As String = "MyPictures"
            Public Shared ReadOnly Personal As String = "Personal"
            Public Shared ReadOnly MyMusic As String = "MyMusic"
            Public Shared ReadOnly System As String = "System"
            Public Shared ReadOnly ProgramFiles As String = "ProgramFiles"
            Public Shared ReadOnly Temp As String = "Temp"
            Public Shared ReadOnly Favorites As String = "Favorites"
            Public Shared ReadOnly NetHood As String = "NetHood"
            Public Shared ReadOnly PrintHood As String = "PrintHood"
            Public Shared ReadOnly ApplicationData As String = "ApplicationData"
            Public Shared ReadOnly Cookies As String = "Cookies"
            Public Shared ReadOnly History As String = "History"
            Public Shared ReadOnly InternetCache As String = "InternetCache"
            Public Shared ReadOnly LocalApplicationData As String = "LocalApplicationData"
            Public Shared ReadOnly Programs As String = "Programs"
            Public Shared ReadOnly Recent As String = "Recent"
            Public Shared ReadOnly SendTo As String = "SendTo"
            Public Shared ReadOnly StartMenu As String = "StartMenu"
            Public Shared ReadOnly StartUp As String = "StartUp"
            Public Shared ReadOnly Templates As String = "Templates"
            Public Shared ReadOnly MyVideo As String = "MyVideo"
            Public Shared ReadOnly MyContacts As String = "MyContacts"
            Public Shared ReadOnly MyDownloads As String = "MyDownloads"
            Public Shared ReadOnly AllUsersDesktop As String = "AllUsersDesktop"
            Public Shared ReadOnly CommonDesktop As String = "CommonDesktop"
            Public Shared ReadOnly AllUsersStartMenu As String = "AllUsersStartMenu"
            Public Shared ReadOnly CommonStartMenu As String = "CommonStartMenu"
            Public Shared ReadOnly AllUsersPrograms As String = "AllUsersPrograms"
            Public Shared ReadOnly CommonPrograms As String = "CommonPrograms"
            Public Shared ReadOnly AllUsersStartUp As String = "AllUsersStartUp"
            Public Shared ReadOnly CommonStartUp As String = "CommonStartUp"
            Public Shared ReadOnly CommonDocuments As String = "CommonDocuments"
            Public Shared ReadOnly CommonTemplates As String = "CommonTemplates"
            Public Shared ReadOnly CommonMusic As String = "CommonMusic"
            Public Shared ReadOnly CommonPictures As String = "CommonPictures"
            Public Shared ReadOnly CommonVideo As String = "CommonVideo"
            Public Shared ReadOnly CommonDownloads As String = "CommonDownloads"
            Public Shared ReadOnly CommonApplicationData As String = "CommonApplicationData"
            Public Shared ReadOnly CommonProgramFiles As String = "CommonProgramFiles"
        End Class

    End Class

#End Region 'Special folder

End Namespace
