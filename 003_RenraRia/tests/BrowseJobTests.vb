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

    ' A file view on the list and the folder tree, put into the form and joined as the main window joins them.
    Private Shared Function NewView(ByVal frm As Form, ByVal list As ListView, ByVal tree As DirView) As Thumbnail.View
        frm.Controls.Add(list)
        frm.Controls.Add(tree)
        frm.Show()
        tree.PropertyFile = AppFunctions.PropertyFile()
        Return New Thumbnail.View(list, tree, New ToolStripLabel, New ToolStripProgressBar)
    End Function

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
            Dim view As Thumbnail.View = NewView(frm, list, tree)
            tree.SelectPath(dir, True)
            Assert.True(WaitFor(Function() list.Items.Count >= 2), "items: " & list.Items.Count)
            Dim names As String() = view.Files().Select(Function(f) f.Name).OrderBy(Function(n) n).ToArray()
            Assert.Equal({"a.jpg", "b.jpg"}, names)
        End Using
        Using unshown As New DirView ' a tree whose window is not made yet takes the folder (its refresh waits for Shown)
            unshown.SelectPath(dir, True)
        End Using
    End Sub

    ''' <summary>
    ''' Picture lists: with the tool bar's Pic List on, a folder dragged from the folder tree onto the file list (as the
    ''' tree drags it) puts its pictures into the picture list; the mode goes off and on again and the tree stays.
    ''' </summary>
    <Fact>
    Public Sub PictureListKeepsThePicturesDroppedIntoIt()
        Dim dir As String = TempDir()
        MakeJpeg(Path.Combine(dir, "a.jpg"), 40, 30)
        MakeJpeg(Path.Combine(dir, "b.jpg"), 40, 30)
        Using answer As Timer = AnswerMessages(New List(Of String)), main As New frmWPIPTC()
            main.Show()
            Dim view As Thumbnail.View = Field(Of Thumbnail.View)(main, "mv_FileView")
            Field(Of DirView)(main, "ViewFolder").SelectPath(dir, False)
            Assert.True(WaitFor(Function() view.Files().Length = 2))
            Dim picList As ToolStripButton = Field(Of ToolStripButton)(main, "tsbPicList")
            picList.PerformClick()                                              ' Pic List on
            Assert.Equal(Thumbnail.View.ViewMode.PictureList, view.Mode)
            Field(Of ToolStripButton)(main, "tsbClearPicList").PerformClick()
            Assert.True(WaitFor(Function() view.Files().Length = 0))
            Dim files As New Specialized.StringCollection
            files.Add(dir)
            Dim data As New DataObject
            data.SetFileDropList(files)                                         ' as the folder tree drags a folder
            Dim list As ListView = Field(Of ListView)(main, "ViewList")
            Dim drop As New DragEventArgs(data, 0, 0, 0, DragDropEffects.All, DragDropEffects.None)
            For Each name As String In {"OnDragEnter", "OnDragOver", "OnDragDrop"}
                GetType(Control).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(list, {drop})
            Next
            Assert.True(WaitFor(Function() view.Files().Length = 2), "items: " & view.Files().Length)
            For i As Integer = 1 To 3                                           ' off, on, off
                picList.PerformClick()
                Application.DoEvents()
            Next
            Assert.Equal(Thumbnail.View.ViewMode.DirectoryList, view.Mode)
            Assert.NotEmpty(Field(Of TreeView)(Field(Of DirView)(main, "ViewFolder"), "TreeView").Nodes)
            AppTests.LetTheWelcomeScreenClose()
        End Using
    End Sub

    ' A control of a form or user control by its field name (the search mask's controls are Friend).
    Private Shared Function Field(Of T)(ByVal owner As Object, ByVal name As String) As T
        Const flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance
        Dim p As Reflection.PropertyInfo = owner.GetType().GetProperty(name, flags)
        If p IsNot Nothing Then Return DirectCast(p.GetValue(owner), T)
        Return DirectCast(owner.GetType().GetField(name, flags).GetValue(owner), T)
    End Function

    ' A JPEG with the given photographer in its Exif data.
    Private Shared Sub MakeJpegWithArtist(ByVal file As String, ByVal artist As String)
        MakeJpeg(file, 40, 30)
        Dim pic As New RenraRia.Picture.Picture(file, False, True)
        Dim jpg As RenraRia.Picture.JPEG = CType(pic.SourceClass, RenraRia.Picture.JPEG)
        jpg.ExifCreate()
        jpg.ExifObject().Page(0).TagAdd(RenraRia.Picture.ExifTag.Artist, artist)
        pic.Save(file)
    End Sub

    ''' <summary>
    ''' Search: the main window's search tab finds the pictures of a folder whose Exif value matches the criterion entered in
    ''' the search mask, and shows them in the file view.
    ''' </summary>
    <Fact>
    Public Sub SearchTabFindsPicturesByTheirExifValue()
        Dim dir As String = TempDir()
        MakeJpegWithArtist(Path.Combine(dir, "jane.jpg"), "Jane")
        MakeJpegWithArtist(Path.Combine(dir, "joe.jpg"), "Joe")
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Threading.Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo("en-US")
        Using answer As Timer = AnswerMessages(New List(Of String)), main As New frmWPIPTC()
            main.Show()
            Dim tabs As TabControl = Field(Of TabControl)(main, "TabControl")
            Dim page As TabPage = tabs.TabPages("tabSearch")
            If Not page.Enabled Then Field(Of ToolStripMenuItem)(main, "mnuExpertMode").PerformClick() ' the expert mode opens the tabs after the second
            tabs.SelectedTab = page
            Dim search As Search.Formular = Field(Of Search.Formular)(main, "mv_SearchView")
            Dim view As Thumbnail.View = Field(Of Thumbnail.View)(main, "mv_FileView")
            Dim run As ToolStripButton = Field(Of ToolStripButton)(main, "tsbSearchWorkRun")
            Dim mask As SearchMask = DirectCast(page.Controls.Find("SeekMaster", True)(0), SplitContainer).Panel1.Controls.OfType(Of SearchMask)().Single()
            Field(Of DirView)(main, "ViewFolder").SelectPath(dir, False) ' the folder chosen in the tree is the search location
            Assert.True(WaitFor(Function() Field(Of TextBox)(mask, "txtSearchLocation").Text = dir))
            Field(Of Button)(mask, "cmdSearchLocationAdd").PerformClick()
            Dim metaType As ListBox = Field(Of ListBox)(mask, "lstSearchMetaType")
            metaType.SelectedIndex = 1                                  ' Exif
            Dim variable As ListBox = Field(Of ListBox)(mask, "lstSearchVariable")
            variable.SelectedItem = "Artist"
            Field(Of TextBox)(mask, "txtSearchValue").Text = "Jane"
            Field(Of Button)(mask, "cmdSearchAdd").PerformClick()
            Assert.Single(search.SearchItems())

            run.PerformClick()
            Assert.True(WaitFor(Function() view.Files().Length = 1), "found: " & view.Files().Length)
            Assert.Equal("jane.jpg", view.Files()(0).Name)
            AppTests.LetTheWelcomeScreenClose()
        End Using
    End Sub

    ''' <summary>
    ''' Search: a year of two digits (5, 95) in an Exif date criterion of the search mask stands for 2005 and 1995, and
    ''' matches the Exif dates of those years.
    ''' </summary>
    <Fact>
    Public Sub SearchYearOfTwoDigitsMatchesTheExifDatesOfThatYear()
        Assert.True(New Search.ExifYear(5).Test("2005:06:01 12:00:00"))
        Assert.True(New Search.ExifYear(95).Test("1995:06:01 12:00:00"))
    End Sub

    ' Closes each message box of the program as it comes up and keeps its text (the timer ticks inside its modal loop).
    Private Shared Function AnswerMessages(ByVal shown As List(Of String)) As Timer
        Dim answer As New Timer With {.Interval = 100}
        AddHandler answer.Tick, Sub()
                                    For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                        If TypeOf f Is dlgMessage AndAlso f.Visible Then
                                            shown.Add(Field(Of String)(f, "_Message"))
                                            If answer.Tag Is Nothing Then f.Close() Else Field(Of Button)(f, CStr(answer.Tag)).PerformClick() ' the button named in Tag
                                        End If
                                    Next
                                End Sub
        answer.Start()
        Return answer
    End Function

    ''' <summary>
    ''' Mail: the pictures chosen in the file view go into a mail file, and 001's mail tool is started with it. The tool
    ''' ends at INI.File's licence check (an unhandled INISecurityException: exit code 1, which the view reports); a mail
    ''' file not written would end it with 101, a tool not started with 200 or 201.
    ''' </summary>
    <Fact>
    Public Sub MailToolIsStartedWithTheChosenPictures()
        Dim dir As String = TempDir()
        MakeJpeg(Path.Combine(dir, "a.jpg"), 40, 30)
        Using frm As New Form, list As New ListView With {.VirtualMode = True}, tree As New DirView
            Dim view As Thumbnail.View = NewView(frm, list, tree)
            tree.SelectPath(dir, True)
            Assert.True(WaitFor(Function() list.VirtualListSize = 1))
            list.SelectedIndices.Add(0)
            Dim shown As New List(Of String)
            Using AnswerMessages(shown)
                view.SendeMail()
            End Using
            Assert.Contains(CType(1, RenraRia.Mail.MailWrapper.ErrorNr).ToString() & " (1)", shown.Single())
        End Using
    End Sub

    ''' <summary>
    ''' File actions: a picture chosen in the main window's file view is deleted through the view's context menu
    ''' (Selection, Delete) after a question: No keeps it, Yes deletes it and it leaves the view.
    ''' </summary>
    <Fact>
    Public Sub ContextMenuDeletesTheChosenPicture()
        Dim dir As String = TempDir()
        MakeJpeg(Path.Combine(dir, "a.jpg"), 40, 30)
        MakeJpeg(Path.Combine(dir, "b.jpg"), 40, 30)
        Dim shown As New List(Of String)
        Using answer As Timer = AnswerMessages(shown), main As New frmWPIPTC()
            main.Show()
            Dim list As ListView = Field(Of ListView)(main, "ViewList")
            Field(Of DirView)(main, "ViewFolder").SelectPath(dir, True)
            Assert.True(WaitFor(Function() list.VirtualListSize = 2), "items: " & list.VirtualListSize)
            Dim first As String = Path.Combine(dir, Field(Of Thumbnail.View)(main, "mv_FileView").Files()(0).Name)
            Dim delete As ToolStripItem = list.ContextMenuStrip.Items.OfType(Of ToolStripMenuItem)().
                Select(Function(m) m.DropDownItems("mv_Delete")).First(Function(i) i IsNot Nothing)
            shown.Clear()
            For Each reply As String In {"cmdNo", "cmdYes"}
                answer.Tag = reply
                list.SelectedIndices.Add(0)
                delete.PerformClick()
                Assert.Equal(reply = "cmdNo", System.IO.File.Exists(first))
            Next
            Assert.Equal({first, first}, shown)
            Assert.True(WaitFor(Function() list.VirtualListSize = 1), "items: " & list.VirtualListSize)
            AppTests.LetTheWelcomeScreenClose()
        End Using
    End Sub

    ''' <summary>
    ''' Folder tree: a right click on a folder opens the tree's context menu; its Rename edits the name in the tree (a new
    ''' name typed, Enter): the folder and its node carry it. Its Delete asks first: No keeps the folder, Yes removes it
    ''' and its node.
    ''' </summary>
    <Fact>
    Public Sub FolderTreeContextMenuRenamesAndDeletesTheFolder()
        Dim dir As String = TempDir()
        Dim folder As String = Path.Combine(dir, "sub")
        Directory.CreateDirectory(folder)
        Dim shown As New List(Of String)
        Using answer As Timer = AnswerMessages(shown), main As New frmWPIPTC()
            main.Show()
            Dim tree As TreeView = Field(Of TreeView)(Field(Of DirView)(main, "ViewFolder"), "TreeView")
            Field(Of DirView)(main, "ViewFolder").SelectPath(dir, True)
            Assert.True(WaitFor(Function() tree.Nodes.Find(folder, True).Length = 1))
            Dim node As TreeNode = tree.Nodes.Find(folder, True)(0)
            node.EnsureVisible()
            MouseClick(tree, &H204, node.Bounds)                                 ' Rename on the folder
            MouseClick(node.ContextMenuStrip, &H201, node.ContextMenuStrip.Items("Rename").Bounds)
            Dim edit As TextBox = tree.Controls.OfType(Of TextBox)().Single()    ' the name's edit box: a new name typed, Enter
            edit.Text = "renamed"
            GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(edit, {System.Windows.Forms.Message.Create(edit.Handle, &H100, New IntPtr(Keys.Enter), IntPtr.Zero)})
            folder = Path.Combine(dir, "renamed")
            node = tree.Nodes.Find(folder, True).Single()                        ' its node (the tree is read anew) and the folder
            Assert.Equal("renamed", node.Text)
            Assert.True(Directory.Exists(folder))
            shown.Clear()
            For Each reply As String In {"cmdNo", "cmdYes"}
                answer.Tag = reply
                node.EnsureVisible()
                Assert.Same(node, tree.GetNodeAt(node.Bounds.Left + node.Bounds.Width \ 2, node.Bounds.Top + node.Bounds.Height \ 2)) ' Delete acts on the node clicked
                MouseClick(tree, &H204, node.Bounds)                         ' right button down and up on the folder
                Dim menu As ContextMenuStrip = node.ContextMenuStrip
                Assert.True(menu.Visible)
                MouseClick(menu, &H201, menu.Items("Delete").Bounds)        ' Delete clicked
                Assert.Equal(reply = "cmdNo", Directory.Exists(folder))
            Next
            Assert.Equal({folder, folder}, shown)
            Assert.Empty(tree.Nodes.Find(folder, True))
            AppTests.LetTheWelcomeScreenClose()
        End Using
    End Sub

    ''' <summary>
    ''' Folder tree, path box: a path typed with Enter whose folder name holds a closing brace (a GUID) but no pipe: an
    ''' existing folder is chosen in the tree, a missing one is told in the message popup.
    ''' </summary>
    <Fact>
    Public Sub FolderTreePathBoxTakesAFolderNamedWithAGuid()
        Dim folder As String = Path.Combine(TempDir(), "{" & Guid.NewGuid().ToString() & "}")
        Directory.CreateDirectory(folder)
        Dim shown As New List(Of String)
        Using answer As Timer = AnswerMessages(shown), frm As New Form, list As New ListView With {.VirtualMode = True}, tree As New DirView
            NewView(frm, list, tree)
            Dim box As Control = Field(Of Control)(tree, "Favorites")
            Dim keyDown As Reflection.MethodInfo = GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            box.Text = folder                                                   ' typed, Enter
            keyDown.Invoke(box, {New KeyEventArgs(Keys.Enter)})
            Dim nodes As TreeView = Field(Of TreeView)(tree, "TreeView")
            Assert.True(WaitFor(Function() nodes.SelectedNode IsNot Nothing AndAlso nodes.SelectedNode.Name = folder))
            Assert.Empty(shown)
            box.Text = folder & "x"                                             ' a folder that is not there
            keyDown.Invoke(box, {New KeyEventArgs(Keys.Enter)})
            Assert.Equal(1, shown.Count)
        End Using
    End Sub

    ' A mouse click as the window system hands it to a control: the pointer moves to the middle of the bounds, then the
    ' button's down message and its up message (the next number).
    Private Shared Sub MouseClick(ByVal c As Control, ByVal down As Integer, ByVal bounds As Rectangle)
        Dim at As New IntPtr((bounds.Top + bounds.Height \ 2) << 16 Or (bounds.Left + bounds.Width \ 2))
        Dim wndProc As Reflection.MethodInfo = GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        For Each msg As Integer In {&H200, down, down + 1}
            wndProc.Invoke(c, {System.Windows.Forms.Message.Create(c.Handle, msg, If(msg = down, New IntPtr(If(down = &H201, 1, 2)), IntPtr.Zero), at)})
        Next
    End Sub

    ''' <summary>
    ''' Browse: the view menu of the file view's context menu shows the folder's pictures as a list, with details and as icons.
    ''' </summary>
    <Fact>
    Public Sub ViewMenuShowsListDetailsAndIcons()
        Dim dir As String = TempDir()
        MakeJpeg(Path.Combine(dir, "a.jpg"), 40, 30)
        Using frm As New Form, list As New ListView With {.VirtualMode = True}, tree As New DirView
            Dim view As Thumbnail.View = NewView(frm, list, tree)
            tree.SelectPath(dir, True)
            Assert.True(WaitFor(Function() list.VirtualListSize = 1))
            Dim viewMenu As ToolStripMenuItem = list.ContextMenuStrip.Items.OfType(Of ToolStripMenuItem)().First(Function(m) m.DropDownItems.ContainsKey("mv_List"))
            For Each shown In {Tuple.Create("mv_List", System.Windows.Forms.View.List), Tuple.Create("mv_Tiles", System.Windows.Forms.View.Details), Tuple.Create("mv_TypeView", System.Windows.Forms.View.LargeIcon)}
                viewMenu.DropDownItems(shown.Item1).PerformClick()
                Assert.Equal(shown.Item2, list.View)
                Assert.Equal("a.jpg", list.Items(0).Text)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Batch work: in the main window's batch tab a saved work list (a value set into IPTC City, then a replace in it) is
    ''' chosen in the tool strip's list and started on the pictures chosen in the file view; frmProcess works both on each. (The tab's
    ''' own variable lists carry hidden names: a value set put together there names no variable here.)
    ''' </summary>
    <Fact>
    Public Sub BatchTabRunsASavedListOnTheChosenPictures()
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Threading.Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo("en-US")
        Dim dir As String = TempDir()
        MakeJpegWithArtist(Path.Combine(dir, "a.jpg"), "Jane")             ' pictures with Exif, as a camera makes them
        MakeJpegWithArtist(Path.Combine(dir, "b.jpg"), "Joe")
        Call New INI.FileBase().Create(AppFunctions.PropertyPath() & "Batch.ini") ' a saved work list: the file is there
        Dim batchLists As New INI.FileBase(AppFunctions.PropertyPath() & "Batch.ini")
        batchLists.SectionAddIfNotExist("TabList", True)
        batchLists.Item("TabList", True).Key("0") = New Global.Batch.ValueSet With {.MetaType = Global.Batch.MetaType.IPTC, .Variable = "City", .Value = "Berlin"}.Save()
        batchLists.Item("TabList", True).Key("1") = New Global.Batch.ValueReplace With {.MetaType = Global.Batch.MetaType.IPTC, .Variable = "City", .SearchValue = {"Berlin"}, .ReplaceValue = "Paris"}.Save()
        batchLists.Save(False)
        Dim shown As New List(Of String)
        Using answer As Timer = AnswerMessages(shown), main As New frmWPIPTC()
            main.Show()
            Dim list As ListView = Field(Of ListView)(main, "ViewList")
            Field(Of DirView)(main, "ViewFolder").SelectPath(dir, True)
            Assert.True(WaitFor(Function() list.VirtualListSize = 2), "items: " & list.VirtualListSize)
            list.SelectedIndices.Add(0)
            list.SelectedIndices.Add(1)

            Dim tabs As TabControl = Field(Of TabControl)(main, "TabControl")
            tabs.SelectedTab = tabs.TabPages("tabBatch")
            Dim batch As Object = Field(Of Object)(main, "mv_BatchView")
            Dim sections As ToolStripWPComboBox = Field(Of ToolStripWPComboBox)(batch, "mv_lstBatchSectionList")
            sections.SelectedIndex = sections.Items.IndexOf("TabList")
            GetType(ComboBox).GetMethod("OnSelectionChangeCommitted", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(sections.Control, {EventArgs.Empty})
            Field(Of ToolStripButton)(batch, "mv_cmdAction").PerformClick()
            ' the click shows the job's window, whose thread opens, changes and saves each picture; the pictures are read
            ' once it is ready (a picture read here while the job saves it would fail the job's save), its output tells what failed
            Using worker As frmProcess = Application.OpenForms.OfType(Of frmProcess)().Last()
                Assert.True(WaitFor(Function() worker.IsReady), "the job did not end")
                Dim cities As String() = Directory.GetFiles(dir).Select(Function(f) CardTests.City(f)).ToArray()
                Assert.True(cities.All(Function(c) c = "Paris"), String.Join(",", cities) & " " & String.Join(" | ", shown) & " " & Field(Of TextBox)(worker, "txtAusgabe").Text)
            End Using
            AppTests.LetTheWelcomeScreenClose()
        End Using
    End Sub

    ''' <summary>
    ''' Batch work built by hand: in the batch tab's value-set and replace pages the meta type is chosen (its lists hold the
    ''' entries in the order of Batch.MetaType), then a variable of that type and the values; Add puts the value set and the
    ''' replace into the work list. (Run on a picture they write nothing: the variables' names are hidden, see the saved list's test.)
    ''' </summary>
    <Fact>
    Public Sub BatchTabBuildsAValueSetAndAReplaceByHand()
        AppTests.StartMainWindow({}, Sub(main)
            Field(Of ToolStripMenuItem)(main, "mnuExpertMode").PerformClick() ' the tabs after IPTC and Exif work in expert mode
            Dim tabs As TabControl = Field(Of TabControl)(main, "TabControl")
            tabs.SelectedTab = tabs.TabPages("tabBatch")
            Dim batch As Object = Field(Of Object)(main, "mv_BatchView")
            Field(Of TabControl)(batch, "mv_BatchTabView").SelectedIndex = 1
            Field(Of ListBox)(batch, "mv_lstValueSetBatchMetaType").SelectedIndex = Global.Batch.MetaType.IPTC
            Field(Of ListBox)(batch, "mv_lstValueSetBatchVariable").SelectedIndex = 0
            Field(Of TextBox)(batch, "mv_txtValueSetBatchValue").Text = "Berlin"
            Field(Of Button)(batch, "mv_cmdValueSetBatchAdd").PerformClick()
            Field(Of TabControl)(batch, "mv_BatchTabView").SelectedIndex = 2
            Field(Of ListBox)(batch, "mv_lstBatchReplaceMetaType").SelectedIndex = Global.Batch.MetaType.EXIF
            Field(Of ListBox)(batch, "mv_lstBatchReplaceVariable").SelectedIndex = 0
            Field(Of TextBox)(batch, "mv_txtBatchReplaceSearchValue").Text = "Jane"
            Field(Of TextBox)(batch, "mv_txtBatchReplaceNewValue").Text = "John"
            Field(Of Button)(batch, "mv_cmdBatchReplaceAdd").PerformClick()
            Dim work = Field(Of ListBox)(batch, "mv_lstBatchWork").Items.Cast(Of Object)().Reverse().Take(2).Reverse().ToArray()
            Dim valueSet = DirectCast(work(0), Global.Batch.ValueSet)
            Dim replace = DirectCast(work(1), Global.Batch.ValueReplace)
            Assert.Equal(Global.Batch.MetaType.IPTC, valueSet.MetaType)
            Assert.Equal("Berlin", valueSet.Value)
            Assert.Equal(Global.Batch.MetaType.EXIF, replace.MetaType)
            Assert.Equal({"Jane"}, replace.SearchValue)
            Assert.Equal("John", replace.ReplaceValue)
        End Sub)
    End Sub

    ''' <summary>
    ''' File search dialog: Ctrl+F in the file view opens it; the text typed into it moves the focus to the first picture
    ''' whose name holds it.
    ''' </summary>
    <Fact>
    Public Sub FileSearchDialogFocusesTheFileTyped()
        Dim dir As String = TempDir()
        MakeJpeg(Path.Combine(dir, "a.jpg"), 40, 30)
        MakeJpeg(Path.Combine(dir, "b.jpg"), 40, 30)
        Using frm As New Form, list As New ListView With {.VirtualMode = True}, tree As New DirView
            Dim view As Thumbnail.View = NewView(frm, list, tree)
            tree.SelectPath(dir, True)
            Assert.True(WaitFor(Function() list.VirtualListSize = 2))
            list.FocusedItem = list.Items(0)
            GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(list, {New KeyEventArgs(Keys.Control Or Keys.F)})
            Dim dlg As dlgFileSearch = Application.OpenForms.OfType(Of dlgFileSearch)().Single()
            Dim strip = DirectCast(dlg.Controls.Find("StatusStrip", False)(0), StatusStrip)
            strip.Items("txtSearchText").Text = "b."
            Assert.EndsWith("b.jpg", list.FocusedItem.Name)
            dlg.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Rename dialog: F2 in the file view opens it for the chosen pictures, which are renamed by the pattern typed into it
    ''' (Exif variable and running number from the number set in the dialog).
    ''' </summary>
    <Fact>
    Public Sub RenameDialogRenamesTheChosenPicturesByThePattern()
        Dim dir As String = TempDir()
        MakeJpegWithArtist(Path.Combine(dir, "IMG_1.jpg"), "Jane")
        MakeJpegWithArtist(Path.Combine(dir, "IMG_2.jpg"), "Jane")
        Using frm As New Form, list As New ListView With {.VirtualMode = True}, tree As New DirView
            Dim view As Thumbnail.View = NewView(frm, list, tree)
            tree.SelectPath(dir, True)
            Assert.True(WaitFor(Function() list.VirtualListSize = 2))
            list.SelectedIndices.Add(0)
            list.SelectedIndices.Add(1)
            Dim typed As Diagnostics.Stopwatch = Nothing
            Dim timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       Dim dlg As dlgRename = Application.OpenForms.OfType(Of dlgRename)().FirstOrDefault(Function(f) f.Visible)
                                       If dlg Is Nothing Then Return
                                       If typed Is Nothing Then
                                           Field(Of NumericUpDown)(dlg, "numLfdNr").Value = 7
                                           Field(Of TextBox)(dlg, "txtRenameString").Text = "%Artist%_%NNN%"
                                           typed = Diagnostics.Stopwatch.StartNew()
                                       ElseIf typed.ElapsedMilliseconds > 3000 Then ' the dialog reads the pictures' values meanwhile
                                           timer.Stop()
                                           Field(Of Button)(dlg, "OK_Button").PerformClick()
                                       End If
                                   End Sub
            timer.Start()
            GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(list, {New KeyEventArgs(Keys.F2)})
            timer.Dispose()
            Assert.Equal({"Jane_007.jpg", "Jane_008.jpg"}, Directory.GetFiles(dir).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(n) n).ToArray())
        End Using
    End Sub

    ''' <summary>
    ''' File actions: the picture chosen in the file view is copied (Selection, copy to) or moved (Selection, move to)
    ''' into the folder picked in the folder chooser that the view's context menu opens.
    ''' </summary>
    <Theory>
    <InlineData("mv_Paste", True)>
    <InlineData("mv_Cut", False)>
    Public Sub ContextMenuCopiesOrMovesThePictureToThePickedFolder(ByVal item As String, ByVal sourceStays As Boolean)
        Dim dir As String = TempDir()
        Dim target As String = TempDir()
        MakeJpeg(Path.Combine(dir, "a.jpg"), 40, 30)
        Using frm As New Form, list As New ListView With {.VirtualMode = True}, tree As New DirView
            Dim view As Thumbnail.View = NewView(frm, list, tree)
            view.FileGroups = AppFunctions.FileGroups()
            tree.SelectPath(dir, True)
            Assert.True(WaitFor(Function() list.VirtualListSize = 1))
            list.SelectedIndices.Add(0)
            ' the user picks the target folder in the folder chooser (Mono's) and confirms it
            Dim timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       Dim chooser As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso f.GetType().Name = "DialogForm")
                                       If chooser Is Nothing Then Return
                                       timer.Stop()
                                       Dim owner As Object = Field(Of Object)(chooser, "owner")
                                       owner.GetType().GetField("selectedPath", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(owner, target)
                                       chooser.DialogResult = DialogResult.OK
                                   End Sub
            timer.Start()
            list.ContextMenuStrip.Items.OfType(Of ToolStripMenuItem)().Select(Function(m) m.DropDownItems(item)).First(Function(i) i IsNot Nothing).PerformClick()
            timer.Dispose()
            Assert.True(System.IO.File.Exists(Path.Combine(target, "a.jpg")))
            Assert.Equal(sourceStays, System.IO.File.Exists(Path.Combine(dir, "a.jpg")))
        End Using
    End Sub

End Class
