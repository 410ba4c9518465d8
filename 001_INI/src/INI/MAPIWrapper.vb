Imports System.IO

''' <summary>
''' SendMail via MAPI
''' </summary>
''' <remarks>Needs "Project Resources.MAPI" including "MSMAPI.DLL".</remarks>
Module MAPIWrapper

    ''' <summary>
    ''' Returncodes of <see cref="MAPIWrapper"/>.
    ''' </summary>
    ''' <remarks>These are NO errorcodes but a more detailed return.</remarks>
    Public Enum ReturnArguments As Integer
        ''' <summary>
        ''' Success
        ''' </summary>
        Ok = 0
        ''' <summary>
        ''' No Arguments have been given.
        ''' </summary>
        EmptyArguments = 100
        ''' <summary>
        ''' File does not exist.
        ''' </summary>
        FileDoesNotExist = 101
        ''' <summary>
        ''' Existing File is neither UTF-8 nor ANSI.
        ''' </summary>
        INIUnCoded = 102
    End Enum

    ''' <summary>
    ''' Characters other than letters and digits that are still accepted in the part before the @.
    ''' </summary>
    Private GuiltyLocalChars As String = ChrW(&H21) & ChrW(&H23) & ChrW(&H24) & ChrW(&H25) & ChrW(&H26) & ChrW(&H27) & _
                                         ChrW(&H2A) & ChrW(&H2B) & ChrW(&H2D) & ChrW(&H2F) & ChrW(&H3D) & ChrW(&H3F) & _
                                         ChrW(&H5E) & ChrW(&H5F) & ChrW(&H60) & ChrW(&H2E) & ChrW(&H7B) & ChrW(&H7C) & _
                                         ChrW(&H7D) & ChrW(&H7E)
    ''' <summary>
    ''' Characters other than letters and digits that are still accepted in the domain, in lower
    ''' case, because TestDomain lowers the text first.
    ''' </summary>
    Private GuiltyDomainChars As String = ChrW(&HE4) & ChrW(&HF6) & ChrW(&HFC)

    ''' <summary>
    ''' Mail by file arguments.
    ''' </summary>
    ''' <param name="Arguments">only first one counts.</param>
    ''' <returns>Returns an <see cref="ReturnArguments"/>. 0 = Success.</returns>
    <STAThread()> _
    Public Function Main(ByVal Arguments As String()) As Integer
        ' The banner is written before any argument is checked, so it appears on every run,
        ' including runs that fail.
        Info()

        ' Return codes
        '   0 = Yes
        ' 100 = No Arguments
        ' 101 = File does not exist
        ' 102 = Wrong file type

        ' bf = ByFile
        Dim bf As String = ""

        ' Only the first argument is read. Any further arguments are ignored.
        If Arguments Is Nothing OrElse Arguments.Length = 0 Then
            Return ReturnArguments.EmptyArguments
        End If
        ' A path that does not exist ends the run before any mail object is created.
        If System.IO.File.Exists(Arguments(0)) = False Then
            Return ReturnArguments.FileDoesNotExist
        Else
            bf = Arguments(0)
        End If

        Dim oDefaults As New INI.Key With {.Name = "Doe Jane", .Value = "00000000", .Comment = "User: 1"}
        ' The file is read here. Files that are neither UTF-8 nor ANSI are reported as UnCoded and
        ' end the run with code 102.
        Dim oINI As New INI.File(bf, oDefaults)
        If oINI.CodeType = INI.CodeType.UnCoded Then
            Return ReturnArguments.INIUnCoded
        End If

        Dim oMail As New Mapi.Mail

        ' Each key name and its value are passed to AddTo in that order. A missing section simply
        ' adds no recipients.
        If oINI.SectionExists("To") Then
            Dim KeyArray() As INI.Key = oINI.Item("To", True).Keys()
            For Each oINIKey As INI.Key In KeyArray
                oMail.AddTo(oINIKey.Name, oINIKey.Value)
            Next
        End If

        ' Same handling as To, for copy recipients.
        If oINI.SectionExists("CC") Then
            Dim KeyArray() As INI.Key = oINI.Item("CC", True).Keys()
            For Each oINIKey As INI.Key In KeyArray
                oMail.AddCC(oINIKey.Name, oINIKey.Value)
            Next
        End If

        ' Same handling as To, for blind copy recipients.
        If oINI.SectionExists("BCC") Then
            Dim KeyArray() As INI.Key = oINI.Item("BCC", True).Keys()
            For Each oINIKey As INI.Key In KeyArray
                oMail.AddBCC(oINIKey.Name, oINIKey.Value)
            Next
        End If

        ' Only the key values are used as attachments. The key names are ignored.
        If oINI.SectionExists("Attachment") Then
            Dim KeyArray() As INI.Key = oINI.Item("Attachment", True).Keys()
            For Each oINIKey As INI.Key In KeyArray
                oMail.AddAttachment(oINIKey.Value)
            Next
        End If

        Dim Body As String = ""
        Dim Subject As String = ""

        If oINI.SectionExists("Mail") Then
            ' A value in the file holds a single line, so line breaks are encoded: Chr(255)
            ' becomes a carriage return as well. For example, "Hi" & Chr(255) & Chr(254) & "Bye"
            ' becomes "Hi" & vbCrLf & "Bye". Missing keys give an empty body or subject.
            With oINI.Item("Mail", True)
                ' Replace 254(byte) with linefeed
                Body = .KeyExt("Body", "").Replace(Chr(254), Chr(10)).Replace(Chr(255), Chr(13))
                Subject = .KeyExt("Subject", "")
            End With
        End If
        ' The INI data is no longer referenced once every value has been copied into the mail.
        oINI = Nothing

        ' The mail program is opened with the prepared message. On failure the code from the mail
        ' object is returned and may fall outside ReturnArguments.
        If oMail.SendPopup(Subject, Body) Then
            Return ReturnArguments.Ok
        Else
            Return oMail.Result
        End If
    End Function

    ''' <summary>
    ''' NameList must have at least as many entries as eMailList. A null or empty address list gives
    ''' Nothing rather than "".
    ''' </summary>
    Private Function ConverteMailList2String(ByVal eMailList As List(Of String), NameList As List(Of String)) As String
        If eMailList Is Nothing Then Return Nothing
        If eMailList.Count = 0 Then Return Nothing

        ' To keep the order
        Dim Final(eMailList.Count - 1) As String

        ' The index i pairs each address with the name at the same position.
        For i As Integer = 0 To Final.GetUpperBound(0)
            Final(i) = eMailList(i)
            If String.IsNullOrEmpty(NameList(i)) = False Then
                Final(i) += "<" & NameList(i) & ">"
            End If
        Next

        Return String.Join("; ", Final)
    End Function

    ''' <summary>
    ''' Shows info in console.
    ''' </summary>
    Public Sub Info()
        Console.WriteLine("MAPIWrapper")
        Console.WriteLine("©2012 Example Software")
        ' The version is read from the assembly information.
        Console.WriteLine("Version: " & My.Application.Info.Version.ToString)
        Console.WriteLine()
        ' Flushed so that the banner is written out before the mail program opens.
        Console.Out.Flush()
    End Sub

    ''' <summary>
    ''' Checks whether the mail name is valid.
    ''' </summary>
    ''' <param name="eMail">Address like local@domain.ext</param>
    ''' <returns>Returns true if valid.</returns>
    Private Function TestMailName(ByVal eMail As String) As Boolean
        ' Null and empty addresses are rejected before splitting.
        If String.IsNullOrEmpty(eMail) Then Return False

        Dim h() As String = eMail.Split("@"c)

        ' Exactly one @ is required. For example, "a@b@c" splits into three parts and fails.
        If h.Length <> 2 Then Return False

        ' The local part and the domain must both pass. Either check failing rejects the whole
        ' address.
        If TestLocalEMailName(h(0)) = False OrElse _
           TestDomain(h(1)) = False Then
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Checks whether the local part of the address is valid.
    ''' </summary>
    ''' <param name="sLocal">String before @.</param>
    ''' <returns>Retruns true if valid.</returns>
    Private Function TestLocalEMailName(ByVal sLocal As String) As Boolean

        If String.IsNullOrEmpty(sLocal) Then Return False

        Dim ci As Char
        ' Letters are lowered before the check, so upper-case letters pass in the same way.
        Dim TestMe As String = sLocal.ToLower

        ' Every character must be a letter, a digit or one of GuiltyLocalChars. The first
        ' character that fails ends the check with False.
        For i As Integer = 0 To TestMe.Length - 1 Step 1
            ci = TestMe(i)

            ' IsLetterOrDigit accepts Unicode letters and digits, not only ASCII.
            Select Case Char.IsLetterOrDigit(ci)
                Case True
                    ' nothing
                Case Else
                    Select Case GuiltyLocalChars.Contains(ci)
                        Case True
                        Case Else
                            Return False
                    End Select
            End Select
        Next

        Return True
    End Function
    ''' <summary>
    ''' Checks whether the domainname is valid.
    ''' </summary>
    ''' <param name="sDomain">String after @.</param>
    ''' <returns>Retruns true if valid.</returns>
    Private Function TestDomain(ByVal sDomain As String) As Boolean

        ' Empty domains are rejected, and domains longer than 64 characters are rejected.
        If String.IsNullOrEmpty(sDomain) Then Return False
        If sDomain.Length > 64 Then Return False
        ' The first character is checked before lowering. A leading digit rejects the domain, so
        ' "1host.de" fails.
        If Char.IsDigit(sDomain, 0) Then Return False

        Dim ci As Char
        Dim TestMe As String = sDomain.ToLower
        Dim j As Integer = 0

        ' Allowed are letters, digits, GuiltyDomainChars, one dot and hyphens before that dot. For
        ' example, "my-host.de" passes, while "a.b.de" and "host.my-de" fail.
        For i As Integer = 0 To TestMe.Length - 1 Step 1
            ci = TestMe(i)
            Select Case Char.IsLetterOrDigit(ci)
                Case True
                    ' nothing
                Case Else
                    Select Case GuiltyDomainChars.Contains(ci)
                        Case True
                        Case Else
                            Select Case ci = "."c
                                Case True
                                    ' j counts the dots seen so far. A second dot rejects the
                                    ' domain, and so does a dot as the last character.
                                    j += 1
                                    If j > 1 Then Return False
                                    ' no dot at the end of the domain
                                    If i = TestMe.Length - 1 Then Return False
                                Case Else
                                    Select Case ci = "-"c
                                        Case True
                                            ' A hyphen is accepted only before the dot. Any other
                                            ' character rejects the domain.
                                            If j > 0 Then Return False
                                        Case Else
                                            Return False
                                    End Select
                            End Select
                    End Select
            End Select
        Next

        Return True
    End Function
End Module
