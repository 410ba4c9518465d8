' Tests of area 6-BRW: folders and thumbnails, picture lists, batch work, search, FTP, memory cards and mail.
Public Class BrowseTests

    Private Shared Function TempDir() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "brw-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ''' <summary>
    ''' Mail: the mail file holds what 001's mail tool reads (To, Attachment, Mail with Subject and Body,
    ''' the body's line breaks coded as the tool decodes them).
    ''' </summary>
    <Fact>
    Public Sub MailFileHoldsWhatTheMailToolReads()
        Dim file As String = Path.Combine(TempDir(), "mail.ini")
        Dim picture As String = Path.Combine(TempDir(), "a.jpg")
        Using mail As New RenraRia.Mail.MailWrapper(64, True, -1)
            mail.AddTo("Jane Doe", "jane@example.org")
            mail.AddAttachment(picture)
            mail.WriteMailFile(file, "2 pictures", "Hello" & vbCrLf & "Bye")
        End Using

        ' read the sections and keys the tool reads (Module MAPIWrapper.Main), as plain INI text
        Dim oINI As New INI.FileBase(file)
        Assert.True(oINI.SectionExists("To"))
        Dim recipient As INI.Key = oINI.Item("To", True).Keys()(0)
        Assert.Equal("Jane Doe", recipient.Name)
        Assert.Equal("jane@example.org", recipient.Value)
        Assert.Equal(picture, oINI.Item("Attachment", True).Keys()(0).Value)
        With oINI.Item("Mail", True)
            Assert.Equal("2 pictures", .KeyExt("Subject", ""))
            Assert.Equal("Hello" & vbCrLf & "Bye", .KeyExt("Body", "").Replace(Chr(254), Chr(10)).Replace(Chr(255), Chr(13)))
        End With
    End Sub

End Class
