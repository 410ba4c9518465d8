Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Windows.Forms

' Tests of area 6-BRW that go through the file view, the folder tree, the batch, the search tab, FTP and the card copy:
' these classes wait for their callers' areas to come into App.vbproj (see Tests.vbproj).
Public Class BrowseJobTests

    Public Sub New()
        RenraRia.Picture.JPEG.JPEGCodec = RenraRia.Picture.JPEG.eJPEGCodec.DotNet
    End Sub

    Private Shared Function TempDir() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "brw-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ' A JPEG the tests make themselves (red left half, blue right half).
    Private Shared Sub MakeJpeg(ByVal file As String, ByVal w As Integer, ByVal h As Integer)
        Using b As New Bitmap(w, h, PixelFormat.Format24bppRgb)
            Using g As Graphics = Graphics.FromImage(b)
                g.FillRectangle(Brushes.Red, 0, 0, w \ 2, h)
                g.FillRectangle(Brushes.Blue, w \ 2, 0, w - w \ 2, h)
            End Using
            b.Save(file, ImageFormat.Jpeg)
        End Using
    End Sub

    ' Lets the forms work (invokes of the background threads) until the condition holds or the time is up.
    Private Shared Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal ms As Integer = 20000) As Boolean
        Dim sw As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
        While sw.ElapsedMilliseconds < ms
            Application.DoEvents()
            If condition() Then Return True
            Threading.Thread.Sleep(20)
        End While
        Return condition()
    End Function

    ''' <summary>
    ''' Browse: a folder chosen in the folder tree shows its pictures in the file view, as the main window joins them.
    ''' </summary>
    <Fact>
    Public Sub FolderTreeShowsThePicturesOfAFolder()
        Dim dir As String = TempDir()
        MakeJpeg(Path.Combine(dir, "a.jpg"), 64, 48)
        MakeJpeg(Path.Combine(dir, "b.jpg"), 48, 64)
        System.IO.File.WriteAllText(Path.Combine(dir, "c.txt"), "no picture")
        Using frm As New Form, list As New ListView, tree As New DirView
            list.VirtualMode = True ' as the main window's designer sets it
            frm.Controls.Add(list)
            frm.Controls.Add(tree)
            frm.Show()
            tree.PropertyFile = AppFunctions.PropertyFile()
            Dim view As New Thumbnail.View(list, tree, New ToolStripLabel, New ToolStripProgressBar)
            tree.SelectPath(dir, True)
            Assert.True(WaitFor(Function() list.Items.Count >= 2), "items: " & list.Items.Count)
            Dim names As String() = view.Files().Select(Function(f) f.Name).OrderBy(Function(n) n).ToArray()
            Assert.Equal({"a.jpg", "b.jpg"}, names)
        End Using
    End Sub

    ''' <summary>
    ''' Picture lists: pictures dropped into the picture list window are saved in its list and come back when the
    ''' window is opened on that list again.
    ''' </summary>
    <Fact>
    Public Sub PictureListKeepsThePicturesDroppedIntoIt()
        Dim dir As String = TempDir()
        Dim pictures As String() = {Path.Combine(dir, "a.jpg"), Path.Combine(dir, "b.jpg")}
        For Each p As String In pictures
            MakeJpeg(p, 40, 30)
        Next
        ' an empty picture list "Holiday" (list type 2: pictures)
        Dim listFile As String = Path.Combine(dir, "lists.ini")
        System.IO.File.WriteAllText(listFile, "[Holiday]" & vbCrLf & "Type=2" & vbCrLf)

        Using pictureList As New frmPictureList(Nothing, listFile, "Holiday")
            pictureList.Show()
            Dim shown As ListView = DirectCast(pictureList.Controls.Find("ListViewPictureList", True)(0), ListView)
            Dim drop As New DragEventArgs(New DataObject(DataFormats.FileDrop, pictures), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy)
            GetType(Control).GetMethod("OnDragDrop", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(shown, {drop})
            Assert.True(WaitFor(Function() shown.VirtualListSize = 2), "items: " & shown.VirtualListSize)
        End Using

        Using again As New frmPictureList(Nothing, listFile, "Holiday")
            again.Show()
            Dim shown As ListView = DirectCast(again.Controls.Find("ListViewPictureList", True)(0), ListView)
            Assert.True(WaitFor(Function() shown.VirtualListSize = 2), "items: " & shown.VirtualListSize)
        End Using
    End Sub

End Class
