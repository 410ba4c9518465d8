Imports System.Windows.Forms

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

    ''' <summary>
    ''' Batch work: a transfer item of a saved work list is read back as it was saved (letter, fields, array positions).
    ''' </summary>
    <Fact>
    Public Sub BatchTransferReadsBackWhatItSaves()
        Dim saved As New Batch.Transfer With {.IPTC = "Keywords", .EXIF = "XPKeywords", .Direction = Batch.Direction.ToIPTC,
                                              .IPTCArrayPos = -1, .ExifArrayPos = 2}
        Dim text As String = saved.Save()
        Assert.StartsWith("U", text)
        Dim loaded = DirectCast(New Batch.Transfer().Load(text), Batch.Transfer)
        Assert.Equal("Keywords", loaded.IPTC)
        Assert.Equal("XPKeywords", loaded.EXIF)
        Assert.Equal(Batch.Direction.ToIPTC, loaded.Direction)
        Assert.Equal(2, loaded.ExifArrayPos)
    End Sub

    ''' <summary>
    ''' Batch work: set and replaced values outside ASCII (saved as Base64) and several search values come back unchanged.
    ''' </summary>
    <Fact>
    Public Sub BatchValueItemsReadBackValuesOutsideAscii()
        Dim setValue As New Batch.ValueSet With {.MetaType = Batch.MetaType.IPTC, .Variable = "City", .Value = "Zürich" & vbCrLf & "Genève"}
        Dim loadedSet = DirectCast(New Batch.ValueSet().Load(setValue.Save()), Batch.ValueSet)
        Assert.Equal(setValue.Value, loadedSet.Value)
        Assert.Equal("City", loadedSet.Variable)

        Dim replace As New Batch.ValueReplace With {.MetaType = Batch.MetaType.EXIF, .Variable = "Artist",
                                                    .SearchValue = {"Müller", "Mueller"}, .ReplaceValue = "Jane"}
        Dim loadedReplace = DirectCast(New Batch.ValueReplace().Load(replace.Save()), Batch.ValueReplace)
        Assert.Equal(replace.SearchValue, loadedReplace.SearchValue)
        Assert.Equal("Jane", loadedReplace.ReplaceValue)
        Assert.Equal(Batch.MetaType.EXIF, loadedReplace.MetaType)
    End Sub

    ''' <summary>
    ''' Batch work: an XMP transfer item of the metering mode (or the ISO speed), read from a work list, goes to the Exif metering-mode (ISO speed) tag.
    ''' </summary>
    <Fact>
    Public Sub BatchXmpTransferOfTheMeteringModeTakesItsExifTag()
        Dim loaded = DirectCast(New Batch.TransferXMP().Load("Y|" & CInt(Batch.XMPAction.FromXMP) & "|exif:MeteringMode"), Batch.TransferXMP)
        Assert.Equal(RenraRia.Picture.ExifTag.MeteringMode, Assert.Single(loaded.Parameter.ExifTags).Tag)
        Assert.False(loaded.Parameter.MultiXMP) ' a single value, read under its own name, not the five fields of the flash
        Dim iso = DirectCast(New Batch.TransferXMP().Load("Y|" & CInt(Batch.XMPAction.FromXMP) & "|exif:ISOSpeed"), Batch.TransferXMP)
        Assert.Equal(RenraRia.Picture.ExifTag.ISOSpeed, Assert.Single(iso.Parameter.ExifTags).Tag)
    End Sub

    ''' <summary>
    ''' Batch work: a picture list stored as a text file over a longer list of an earlier run holds only the new lines.
    ''' </summary>
    <Fact>
    Public Sub BatchTextListStoredOverALongerOneHoldsOnlyTheNewLines()
        Dim list As New Batch.Misc.ImageList With {.StorePath = Path.Combine(TempDir(), "list.txt"), .Type = Batch.Misc.ImageList.ListType.TextFile}
        list.Files.AddRange({"/pictures/first-long-name.jpg", "/pictures/second-long-name.jpg"})
        list.Store()
        list.Append("/p/a.jpg")
        list.Store()
        Assert.Equal(New String() {"/p/a.jpg"}, System.IO.File.ReadAllLines(list.StorePath))
    End Sub

    ''' <summary>
    ''' Starts a vsftpd on 127.0.0.1 (on a free port, given back) for anonymous upload into /upload of a new folder
    ''' (root/upload); the caller kills it.
    ''' </summary>
    Friend Shared Function StartFtpServer(ByVal dir As String, ByRef port As Integer) As Process
        Dim root As String = Path.Combine(dir, "root")
        Directory.CreateDirectory(Path.Combine(root, "upload"))
        Directory.CreateDirectory(Path.Combine(dir, "empty"))
        ' vsftpd refuses a writable root for anonymous users: the root stays 755, the upload folder is 777
        Process.Start("chmod", "755 " & root).WaitForExit()
        Process.Start("chmod", "777 " & Path.Combine(root, "upload")).WaitForExit()
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        port = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        Dim conf As String = Path.Combine(dir, "vsftpd.conf")
        System.IO.File.WriteAllLines(conf, {"listen=YES", "listen_address=127.0.0.1", "listen_port=" & port, "background=NO",
            "anonymous_enable=YES", "local_enable=NO", "write_enable=YES", "anon_upload_enable=YES", "anon_mkdir_write_enable=YES",
            "anon_other_write_enable=YES", "anon_root=" & root, "anon_umask=022", "no_anon_password=YES", "pasv_enable=YES",
            "pasv_address=127.0.0.1", "pasv_min_port=" & (port + 1), "pasv_max_port=" & (port + 40), "seccomp_sandbox=NO",
            "secure_chroot_dir=" & Path.Combine(dir, "empty")})
        Dim server As Process = Process.Start(New ProcessStartInfo("/usr/sbin/vsftpd", conf) With {.UseShellExecute = False})
        Threading.Thread.Sleep(500)
        Return server
    End Function

    ''' <summary>
    ''' FTP upload: the FTP client the FTP tab works with lists the server's folders and uploads a picture into one of them
    ''' (vsftpd on 127.0.0.1, started by the test). The FTP tab itself stops at INI.File's licence check (its work list).
    ''' </summary>
    <Fact>
    Public Sub FtpUploadsAPictureIntoAServerFolder()
        Dim dir As String = TempDir()
        Dim picture As String = Path.Combine(dir, "a.jpg")
        Using b As New System.Drawing.Bitmap(64, 48)
            b.Save(picture, System.Drawing.Imaging.ImageFormat.Jpeg)
        End Using
        Dim port As Integer
        Dim server As Process = StartFtpServer(dir, port)
        Try
            Dim client As New RenraRia.FTP("ftp://127.0.0.1:" & port, "anonymous", "guest", False)
            Dim items As List(Of RenraRia.FTP.FTPListItem) = client.DirectoryRead("/", False)
            Assert.NotNull(items)
            Assert.Contains(items, Function(i) i.IsFolder AndAlso i.Name = "upload")

            Dim states As List(Of RenraRia.FTP.FtpState) = client.FilesUpLoadInit({picture}, "/upload")
            Assert.Equal(1, states.Count)
            client.StartUpload()
            ' the upload goes on in the client's callbacks; its state is set complete when the server has the file or it failed
            Assert.True(states(0).OperationComplete.WaitOne(20000), "the upload did not end")
            Dim uploaded As String = Path.Combine(dir, "root", "upload", "a.jpg")
            Assert.True(System.IO.File.Exists(uploaded), "not uploaded: " & states(0).OperationException?.ToString())
            Assert.Equal(System.IO.File.ReadAllBytes(picture), System.IO.File.ReadAllBytes(uploaded))

            ' download queue: a file missing on the server fails, the queue goes on with the next and ends
            Dim finished As New Threading.ManualResetEvent(False)
            AddHandler client.DownLoadFinished, Sub() finished.Set()
            Dim local As String = Path.Combine(dir, "down")
            Directory.CreateDirectory(local)
            client.FilesDownLoadInit(local, {New RenraRia.FTP.FTPItem("/upload/missing.jpg", RenraRia.FTP.FTPFileSystemType.File),
                                             New RenraRia.FTP.FTPItem("/upload/a.jpg", RenraRia.FTP.FTPFileSystemType.File)})
            client.StartDownload()
            Assert.True(finished.WaitOne(20000), "the download queue stalled")
            Assert.Equal(System.IO.File.ReadAllBytes(picture), System.IO.File.ReadAllBytes(Path.Combine(local, "a.jpg")))

            ' a further start while a download runs (as the FTP tab starts each new download) skips no file of the queue
            System.IO.File.Copy(picture, Path.Combine(dir, "root", "upload", "b.jpg"))
            finished.Reset()
            local = Path.Combine(dir, "down2")
            Directory.CreateDirectory(local)
            client.FilesDownLoadInit(local, {New RenraRia.FTP.FTPItem("/upload/a.jpg", RenraRia.FTP.FTPFileSystemType.File),
                                             New RenraRia.FTP.FTPItem("/upload/b.jpg", RenraRia.FTP.FTPFileSystemType.File)})
            client.StartDownload()
            client.StartDownload()
            Assert.True(finished.WaitOne(20000), "the download queue stalled")
            Assert.True(System.IO.File.Exists(Path.Combine(local, "b.jpg")), "b.jpg skipped")
        Finally
            If Not server.HasExited Then server.Kill()
        End Try
    End Sub

    ''' <summary>
    ''' FTP read stream: 24000 bytes from the start of a file of 300 MB are the file's bytes also past the end of the
    ''' first cache block; a file of 100 bytes whose data stream ends after 40 (the connection dropped): Read ends with
    ''' 0 bytes. (The stream's own RETR has a hidden method name, so its data stream is set here.)
    ''' </summary>
    <Fact>
    Public Sub FtpReadStreamReadsBlocksAndEndsWithTheDataStream()
        Const flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        Dim t As Type = GetType(RenraRia.FTPRoutinen.FTPReadFileStream)
        Dim data As Byte() = Enumerable.Range(0, 32768).Select(Function(i) CByte(i Mod 251)).ToArray()
        Dim open As Func(Of Long, Integer, Stream) =
            Function(length, streamed)
                Dim st As Stream = DirectCast(Runtime.Serialization.FormatterServices.GetUninitializedObject(t), Stream)
                t.GetField("_ContentLength", flags).SetValue(st, length)
                t.GetMethod("Init", flags).Invoke(st, Nothing)
                t.GetField("_Stream", flags).SetValue(st, New MemoryStream(data, 0, streamed))
                Return st
            End Function
        Dim buffer(23999) As Byte
        Assert.Equal(24000, open(300000000L, data.Length).Read(buffer, 0, 24000))
        Assert.Equal(data.Take(24000), buffer)
        Dim s As Stream = open(100L, 40)
        Dim read As Threading.Tasks.Task(Of Integer) = Threading.Tasks.Task.Run(Function() s.Read(buffer, 0, 100))
        Assert.True(read.Wait(5000), "Read did not end")
        Assert.Equal(0, read.Result)
    End Sub

    ''' <summary>
    ''' FTP tab without its constructor (its work list stops at INI.File's licence check): the control is built by
    ''' UserControl's constructor and its InitializeComponent, with an FTP client that connects to nothing.
    ''' </summary>
    Private Shared Function FtpTab() As FTPControl
        Const flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance
        Dim tab As FTPControl = DirectCast(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(FTPControl)), FTPControl)
        GetType(UserControl).GetConstructor(Type.EmptyTypes).Invoke(tab, Nothing)
        GetType(FTPControl).GetMethod("InitializeComponent", flags).Invoke(tab, Nothing)
        GetType(FTPControl).GetProperty("_FTP", flags).SetValue(tab, New RenraRia.FTP("ftp://127.0.0.1:1", "anonymous", "guest", False))
        Return tab
    End Function

    ''' <summary>
    ''' FTP transfer list: Continue drops an item that holds no transfer state and goes on with the others;
    ''' Stop clears the list and its progress controls also for a download, whose file is kept on failure.
    ''' </summary>
    <Fact>
    Public Sub FtpTransferListContinueAndStop()
        Const flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        Dim tab As FTPControl = FtpTab()
        Dim list As ListView = DirectCast(GetType(FTPControl).GetProperty("lvTransAction", flags).GetValue(tab), ListView)
        Dim state As New RenraRia.FTP.FtpState With {.DeleteFileByFailure = False, .OperationException = New Exception()}
        Dim done As New ListViewItem({"a.jpg", "x", "", "", "", ""})
        Dim kept As New ListViewItem({"b.jpg", "x", "", "", "", ""}) With {.Tag = state}
        list.Items.AddRange({done, kept})
        GetType(FTPControl).GetMethod("TransferContinueStart", flags).Invoke(tab, {Nothing, EventArgs.Empty})
        Assert.Equal(1, list.Items.Count)
        Assert.Same(kept, list.Items(0))
        Assert.Null(state.OperationException)

        Dim bar As New ProgressBar, speed As New Label With {.Text = "1 KB/s"}
        state.ProgressBar = bar
        state.SpeedLabel = speed
        state.ListItem = kept
        list.Controls.Add(bar)
        list.Controls.Add(speed)
        GetType(FTPControl).GetMethod("_tsmTransferStop_Click", flags).Invoke(tab, {Nothing, EventArgs.Empty})
        Assert.Equal(0, list.Items.Count)
        Assert.DoesNotContain(bar, list.Controls.Cast(Of Control)())
        Assert.DoesNotContain(speed, list.Controls.Cast(Of Control)())
        Assert.True(bar.IsDisposed)
    End Sub

    ''' <summary>
    ''' FTP tab's texts: the data asked for a culture other than the loaded one are that culture's texts, not the
    ''' loaded ones; the loaded culture's data are the texts set for it.
    ''' </summary>
    <Fact>
    Public Sub FtpTabCultureDataAreThoseOfTheCultureAskedFor()
        Dim tab As RenraRia.Localization.ILocalizationResource = DirectCast(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(FTPControl)), FTPControl)
        Dim names As String() = Nothing, before As String() = Nothing, values As String() = Nothing
        Dim culture As String = tab.GetCurrentCultureName()
        tab.GetCultureData(culture, names, before)
        Try
            tab.SetCultureData("de-DE", {names(0)}, {"Nicht verbunden"})
            Assert.True(tab.GetCultureData("de-DE", names, values))
            Assert.Equal("Nicht verbunden", values(0))
            Assert.True(tab.GetCultureData("en-US", names, values))
            Assert.Equal(FTPControl.GetLocalResources("en-US", Nothing), values)
        Finally
            tab.SetCultureData(culture, names, before)
        End Try
    End Sub

End Class
