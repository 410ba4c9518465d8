Imports RenraRia.Picture
Imports RenraRia.File
Imports RenraRia.Localization
Imports RenraRia.Initialization
Imports Microsoft.WindowsAPICodePack.Taskbar

Partial Public Class frmWPIPTC
    Inherits System.Windows.Forms.Form
    Implements ILocalizationResource

#Region "Import GPS Track"
    ''' <summary>
    ''' Both the GPS and GPX toolbar buttons open the same import dialog modally. The Using block
    ''' disposes the dialog once ShowDialog returns, so nothing from it outlives the click.
    ''' </summary>
    Private Sub ImportGPSTrack_Click(sender As System.Object, e As System.EventArgs) Handles tsbGPSImport.Click, tsbGPXImport.Click
        Using dlg As New dlgGPSTracksImport

            dlg.ShowDialog(Me)

        End Using
    End Sub
#End Region

    Private Sub tsmOrderLicense_Click(sender As System.Object, e As System.EventArgs) Handles tsmOrderLicense.Click
        dk.Go()
    End Sub

#Region "Country Strings"
    ''' <summary>
    ''' Opens the language dialog modally and disposes it on return. The menu item that triggers
    ''' this is visible only when the Help menu was opened with Ctrl held; see
    ''' ShowCountryStringsMenuItem.
    ''' </summary>
    Private Sub tsmCountryStrings_Click(sender As System.Object, e As System.EventArgs) Handles tsmCountryStrings.Click
        Using Dlg As New dlgLanguage

            Dlg.ShowDialog(Me)

        End Using
    End Sub

    ''' <summary>
    ''' Runs each time the Help menu drops down, so the Country Strings item is decided afresh on
    ''' every opening. It appears only if Ctrl is held at that moment, and it hides again the next
    ''' time the menu opens without Ctrl.
    ''' </summary>
    Private Sub ShowCountryStringsMenuItem(sender As System.Object, e As System.EventArgs) Handles HilfeToolStripMenuItem.DropDownOpening

        ' ModifierKeys is read at the moment the menu opens. Masking it with Keys.Control gives
        ' zero unless Ctrl is down, and comparing with Nothing compares against that zero.
        Dim CtrlKey As Boolean = ((System.Windows.Forms.Control.ModifierKeys And Keys.Control) <> Nothing)

        If CtrlKey Then
            tsmCountryStrings.Visible = True
        Else
            tsmCountryStrings.Visible = False
        End If

    End Sub
#End Region

#Region "Taskbar"
    ''' <summary>
    ''' Mirrors the status-strip progress bar onto the Windows taskbar button, using each repaint of
    ''' the bar as the trigger. Nothing is sent while the taskbar manager _tbm is Nothing.
    ''' </summary>
    Private Sub ToolStripProgress_Paint(sender As System.Object, e As System.Windows.Forms.PaintEventArgs) Handles ToolStripProgress.Paint
        If (_tbm IsNot Nothing) Then
            ' _LastProgressValue stops repeated taskbar calls when the value has not moved. For
            ' example, value 40 painted three times sends SetProgressValue(40, Maximum) once, and
            ' a change to 41 sends the next call.
            If (ToolStripProgress.Value <> _LastProgressValue) Then
                _LastProgressValue = ToolStripProgress.Value
                _tbm.SetProgressValue(ToolStripProgress.Value, ToolStripProgress.Maximum, Me.Handle)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Turns the taskbar indicator on and off together with the bar's visibility, as long as _tbm
    ''' exists.
    ''' </summary>
    Private Sub ToolStripProgress_VisibleChanged(sender As System.Object, e As System.EventArgs) Handles ToolStripProgress.VisibleChanged
        If _tbm IsNot Nothing Then
            If ToolStripProgress.Visible Then
                _tbm.SetProgressState(TaskbarProgressBarState.Normal, Me.Handle)
            Else
                _tbm.SetProgressState(TaskbarProgressBarState.NoProgress, Me.Handle)
                ' Resetting to -1, a value the bar never holds, makes the first Paint after the
                ' bar reappears push its value even if it equals the last value sent.
                Me._LastProgressValue = -1
            End If
        End If
    End Sub
#End Region

#Region "ToolStripManager"

    ''' <summary>
    ''' Keeps at least 30 pixels to the right of the splitter. When the container is narrower than
    ''' SplitterDistance + 30, the splitter is pulled back to Width - 30. For example, width 500
    ''' with distance 480 gives a new distance of 470.
    ''' </summary>
    Private Sub SplitContainer_LayoutCompleted(sender As System.Object, e As System.EventArgs)
        With CType(sender, WPSplitContainer)
            If .Width < .SplitterDistance + 30 Then
                Try
                    .SplitterDistance = .Width - 30
                Finally
                End Try
            End If
        End With
    End Sub
#End Region

#Region "LogINI changed"
    ''' <summary>
    ''' Reacts when the watched log INI file is changed or created. Only the instance that is last
    ''' among the processes with the looked-up name handles it. The file must contain the expected
    ''' section. A matching key name in that section starts CopyCard, unless a CopyCard form is
    ''' already open, and a failure to start shows an information message instead of throwing.
    ''' </summary>
    Private Sub LogINIHandler_Changed(sender As System.Object, e As System.IO.FileSystemEventArgs) Handles _LogINIHandler.Changed, _LogINIHandler.Created
        Dim processes() As System.Diagnostics.Process = System.Diagnostics.Process.GetProcessesByName(qi.gdo("")) 'Die Anzahl der Prozesse ermitteln, die sich auf dem System befinden

        Dim check As Boolean = False

        If (processes.Length > 0) Then '0 based array, e.g. the array "Process" has 1 element at index "0"

            If (processes(processes.GetUpperBound(0)).Id = Process.GetCurrentProcess.Id) Then 'Check: Is this process the newest process? If yes, then flag this process!
                check = True
            End If
        End If

        ' The process list is read a second time and the same test is repeated. check is never
        ' reset between the two passes, so it stays True if either pass found this process last.
        processes = System.Diagnostics.Process.GetProcessesByName(qi.gdo("")) 'Die Anzahl der Prozesse ermitteln, die sich auf dem System befinden

        If (processes.Length > 0) Then '0 based array, e.g. the array "Process" has 1 element at index "0"

            If (processes(processes.GetUpperBound(0)).Id = Process.GetCurrentProcess.Id) Then 'Check: Is this process the newest process? If yes, then flag this process!
                check = True
            End If
        End If

        ' If neither pass flagged this process, the event is ignored here.
        If Not check Then
            Exit Sub
        End If

        Dim IniHandler As New INI.FileBase(e.FullPath)

        ' A missing section ends the handler before any form is touched.
        If Not IniHandler.SectionExists(qi.gdo("")) Then Exit Sub

        Dim Section As INI.Section, FormType As System.Type = Nothing, RunFunction As System.Action = Nothing

        ' The section is taken with True as the second argument to Item. Only the names of its
        ' keys are used below, never their values.
        Section = IniHandler.Item(qi.gdo(""), True)

        ' Keys are handled in file order, and a key name that matches no Case is ignored.
        For Each Key As INI.Key In Section.Keys

            Select Case Key.Name
                Case qi.gdo("")
                    ' FormType and RunFunction pair the form class to look for with the method
                    ' that opens it, so the open-form check and the call refer to the same thing.
                    FormType = GetType(CopyCard)
                    RunFunction = AddressOf Me.CopyCard

                    '*Check whether a form of this type already exists
                    For Each Form As System.Windows.Forms.Form In Application.OpenForms
                        ' Exit Sub leaves the whole handler, so when a CopyCard form is already
                        ' open, every key after this one in the section is skipped as well.
                        If Form.GetType Is FormType Then Exit Sub
                    Next
                    '*End check

                    Try
                        RunFunction.Invoke()
                    Catch
                        ' The message is the INIStartProcess resource formatted with the key name,
                        ' so the user sees which entry failed; the exception itself is discarded.
                        RenraRia.MessageBox.Message.Show(String.Format(frmWPIPTC._Resources(ResourceIndex.INIStartProcess), Key.Name), qi.gdo(""), RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, qi.gdo(""))
                    End Try
            End Select
        Next
    End Sub
#End Region

#Region "Drucken"

    ''' <summary>
    ''' Reuses one print window across clicks and recreates it only after it has been disposed. The
    ''' picture currently in the viewer, if any, is added to it. The window is then shown
    ''' non-modally with this form as owner, so repeated clicks collect pictures in the same window.
    ''' </summary>
    Private Sub Print_Click(sender As System.Object, e As System.EventArgs) Handles tsmPrint.Click
        If _PrintDialog Is Nothing OrElse _PrintDialog.IsDisposed Then
            _PrintDialog = New frmPrint
        End If

        Dim CurrentPicture As RenraRia.Picture.Picture = mv_Verbinder.Picture
        If CurrentPicture IsNot Nothing Then
            _PrintDialog.AddPicture(CurrentPicture)
        End If

        If _PrintDialog.Visible = False Then
            _PrintDialog.Show(Me)
        End If
    End Sub

    ''' <summary>
    ''' The split button remembers the last chosen print option in its Tag, and clicking the button
    ''' face repeats that option. An empty Tag, as before any choice has been made, falls back to
    ''' plain printing.
    ''' </summary>
    Private Sub tsbPrintEx_ButtonClick(sender As System.Object, e As System.EventArgs) Handles tsbPrintEx.ButtonClick
        If tsbPrintEx.Tag Is Nothing OrElse tsbPrintEx.Tag Is tsbPrintSimple Then 'Print
            tsmPrint.PerformClick()
            Exit Sub
        End If

        If tsbPrintEx.Tag Is tsmPrintFavoriteTemplate Then 'FavoriteTemplate
            tsmPrintFavoriteTemplate.PerformClick()
            Exit Sub
        End If

        If tsbPrintEx.Tag Is tsmPrintTemplate Then 'ChooseDialogTemplate
            tsmPrintTemplate.PerformClick()
            Exit Sub
        End If
    End Sub

    Private Sub PrintSimple_Click(sender As Object, e As EventArgs) Handles tsbPrintSimple.Click
        ' Storing the menu item itself in Tag, and copying its image and tooltip, makes the split
        ' button show and repeat this option next time.
        tsbPrintEx.Tag = sender
        With CType(sender, ToolStripMenuItem)
            tsbPrintEx.Image = .Image
            tsbPrintEx.ToolTipText = .ToolTipText
        End With

        tsmPrint.PerformClick()
    End Sub

    ''' <summary>
    ''' Prints the selected files through a fixed template, showing the window first if it is
    ''' hidden. NewForm records that this handler opened the window. If the template does not load
    ''' or the pictures cannot be placed, a window opened just for this call is closed and disposed,
    ''' while a window the user already had open stays.
    ''' </summary>
    Private Sub PrintFavoriteTemplate_Click(sender As System.Object, e As System.EventArgs) Handles tsmPrintFavoriteTemplate.Click
        Dim NewForm As Boolean = False
        tsbPrintEx.Tag = sender
        With CType(sender, ToolStripMenuItem)
            tsbPrintEx.Image = .Image
            tsbPrintEx.ToolTipText = .ToolTipText
        End With

        If _PrintDialog Is Nothing OrElse _PrintDialog.IsDisposed Then
            _PrintDialog = New frmPrint
        End If

        If _PrintDialog.Visible = False Then
            _PrintDialog.Show(Me)
            NewForm = True
        End If

        If _PrintDialog.LoadTemplate(qi.gdo("")) = True Then
            ' On success the handler returns here and leaves the window open with the filled
            ' template.
            If _PrintDialog.AddPictureToTemplate(mv_FileView.SelectedFiles, Nothing) Then Exit Sub
            If NewForm Then
                _PrintDialog.Close()
                _PrintDialog.Dispose()
                _PrintDialog = Nothing
            End If
        Else
            If NewForm Then
                _PrintDialog.Close()
                _PrintDialog.Dispose()
                _PrintDialog = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lets the user pick a template (LoadTemplate with Nothing) and fills it with the selected
    ''' files. Unlike the favourite path, the window is shown only after success. On any failure a
    ''' hidden window is disposed and the field is cleared, while a visible window is left as it is.
    ''' </summary>
    Private Sub PrintTemplate_Click(sender As System.Object, e As System.EventArgs) Handles tsmPrintTemplate.Click
        tsbPrintEx.Tag = sender
        With CType(sender, ToolStripMenuItem)
            tsbPrintEx.Image = .Image
            tsbPrintEx.ToolTipText = .ToolTipText
        End With

        If _PrintDialog Is Nothing OrElse _PrintDialog.IsDisposed Then
            _PrintDialog = New frmPrint
        End If

        If _PrintDialog.LoadTemplate(Nothing) Then
            If _PrintDialog.AddPictureToTemplate(mv_FileView.SelectedFiles, Nothing) Then
                If _PrintDialog.Visible Then Exit Sub
                _PrintDialog.Show(Me)
                Exit Sub
            End If

            If _PrintDialog.Visible Then Exit Sub
            _PrintDialog.Dispose()
            _PrintDialog = Nothing
            Exit Sub
        End If

        If _PrintDialog.Visible Then Exit Sub
        _PrintDialog.Dispose()
        _PrintDialog = Nothing
    End Sub
#End Region

#Region "Patch EXIF"

    ''' <summary>
    ''' Each click creates a new non-modal PatchExif window on the file view. No reference is kept,
    ''' so several such windows can be open at once.
    ''' </summary>
    Private Sub PatchExif_Click(sender As System.Object, e As System.EventArgs) Handles tsbPatchExif.Click
        Dim frmPatch As New PatchExif(mv_FileView)
        frmPatch.Show(Me)
    End Sub

#End Region

#Region "Fotobearbeitung"
    ''' <summary>
    ''' Opens the single image-editing window for the picture in the viewer and does nothing when
    ''' there is no current picture. The window is created again only if it was never made or has
    ''' been disposed. Show runs before the Picture assignment, so a newly created window is already
    ''' visible when it receives the picture.
    ''' </summary>
    Private Sub WorkImage_Click(sender As System.Object, e As System.EventArgs) Handles tsbWorkPicture.Click
        If mv_Verbinder.Picture Is Nothing Then Exit Sub

        If _DlgWork Is Nothing OrElse _DlgWork.IsDisposed Then
            _DlgWork = New frmWorkImage(AppFunctions.PropertyFile(), ToolStripManager)
        End If

        If _DlgWork.Visible = False Then _DlgWork.Show(Me)
        _DlgWork.Picture = mv_Verbinder.Picture
    End Sub

    Private Sub WorkImageMenu_Click(sender As System.Object, e As System.EventArgs) Handles tsmWorkImage.Click
        tsbWorkPicture.PerformClick()
    End Sub

    ''' <summary>
    ''' The toolbar button and the menu item both act as indicators of the editing window. This
    ''' handler and DlgWork_VisibleChanged keep their Checked state in step with it.
    ''' </summary>
    Private Sub DlgWork_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles _DlgWork.FormClosing
        tsbWorkPicture.Checked = False
        tsmWorkImage.Checked = False
    End Sub

    Private Sub DlgWork_VisibleChanged(sender As System.Object, e As System.EventArgs) Handles _DlgWork.VisibleChanged
        If _DlgWork.Visible Then
            tsbWorkPicture.Checked = True
            tsmWorkImage.Checked = True
        Else
            tsbWorkPicture.Checked = False
            tsmWorkImage.Checked = False
        End If
    End Sub
#End Region

#Region "Editor"
    Private Sub Editor_Click(sender As System.Object, e As System.EventArgs)
    End Sub
#End Region

#Region "TabPageControl"
    ''' <summary>
    ''' Toggles expert mode, with the item's Checked state at click time choosing the branch.
    ''' Unchecked turns the mode off: only the first two tabs stay usable, the selection moves back
    ''' to tab 1 if it was further right, image editing is disabled and an open editing window is
    ''' closed. Checked enables every tab from index 2 on and re-enables editing only when a picture
    ''' is loaded.
    ''' </summary>
    Private Sub TabPageControl_Click(sender As System.Object, e As System.EventArgs) Handles mnuExpertMode.Click
        With CType(sender, ToolStripMenuItem)
            If .Checked = False Then
                .BackColor = Color.Maroon
                .Text = _Resources(ResourceIndex.ExpertModeOff)

                If TabControl.SelectedIndex > 1 Then
                    TabControl.SelectedIndex = 1
                End If

                ' With TabCount 5, pages 2, 3 and 4 are disabled; with two tabs or fewer the loop
                ' does not run.
                For i As Integer = 2 To (TabControl.TabCount - 1)
                    TabControl.TabPages(i).Enabled = False
                Next

                tsbWorkPicture.Enabled = False
                tsmWorkImage.Enabled = False

                If _DlgWork IsNot Nothing AndAlso Not _DlgWork.IsDisposed AndAlso _DlgWork.Visible Then
                    Me._DlgWork.Close()
                    _DlgWork.Dispose()
                End If

            ElseIf .Checked Then
                .BackColor = Color.ForestGreen
                .Text = _Resources(ResourceIndex.ExpertModeOn)

                For i As Integer = 2 To (TabControl.TabCount - 1)
                    TabControl.TabPages(i).Enabled = True
                Next

                If mv_Verbinder.Picture IsNot Nothing Then
                    tsbWorkPicture.Enabled = True
                    tsmWorkImage.Enabled = True
                End If
            End If
        End With
    End Sub
#End Region

#Region "Structure"

    ''' <summary>
    ''' Fills the structure window with a text dump of the current picture and skips pictures whose
    ''' ImageType is at or below Type.Nothing. The window is reused while it is alive, and its text
    ''' is replaced on every click. The dump comes from .Structure, called with 0 and a tab
    ''' character as arguments.
    ''' </summary>
    Private Sub Structure_Click(sender As System.Object, e As System.EventArgs) Handles tsmImageInfoDump.Click
        If mv_Verbinder.Picture Is Nothing Then Exit Sub

        With mv_Verbinder.Picture
            If .ImageType <= RenraRia.Picture.Type.[Nothing] Then Exit Sub

            If frmStructure Is Nothing OrElse frmStructure.IsDisposed Then
                frmStructure = New frmStructure(AppFunctions.PropertyFile())
            End If

            frmStructure.StrucView.Text = .[Structure](0, qi.gdo(""), ControlChars.Tab)
            If frmStructure.Visible = False Then frmStructure.Show(Me)
        End With
    End Sub
#End Region

#Region "Colorinfo"
    ''' <summary>
    ''' Hands the current picture to the colour utilities window, reusing that window while it is
    ''' alive. Pictures that can supply a BitmapSource pass index 0 as one; all others pass index 0
    ''' as a Bitmap through Source.
    ''' </summary>
    Private Sub ColorInfo_Click(sender As System.Object, e As System.EventArgs) Handles tsmHistogram.Click
        If mv_Verbinder.Picture Is Nothing Then Exit Sub

        With mv_Verbinder.Picture
            If .ImageType <= RenraRia.Picture.Type.[Nothing] Then Exit Sub

            If frmColorInfo Is Nothing OrElse frmColorInfo.IsDisposed Then
                frmColorInfo = New frmColorUtilities(AppFunctions.PropertyFile())
            End If

            If frmColorInfo.Visible = False Then frmColorInfo.Show(Me)

            If .CanBitmapSource Then
                frmColorInfo.BitmapSource = .BitmapSource(0UI)
            Else
                frmColorInfo.Source = .Bitmap(0)
            End If
        End With
    End Sub
#End Region

#Region "TemplateString"
    ''' <summary>
    ''' Counts how many times SearchString repeats back to back at the start of Text. It walks Text
    ''' in steps of SearchString's length, comparing the hash code of each chunk with that of
    ''' SearchString. It stops at the first chunk that differs or when too few characters remain.
    ''' For example, "ababx" with "ab" returns 2, and a Text that does not start with SearchString
    ''' returns 0.
    ''' </summary>
    Public Shared Function CountStartString(ByVal Text As String, ByVal SearchString As String) As Integer
        If Not Text.StartsWith(SearchString) Then Return 0

        Dim StartPosition As Integer = 0, Count As Integer = 0, NumSearchChars = SearchString.Length, txtLength = Text.Length,
        toFindHash As Integer = SearchString.GetHashCode

        While (StartPosition + NumSearchChars <= txtLength)

            If (Text.Substring(StartPosition, NumSearchChars).GetHashCode = toFindHash) Then
                Count += 1
                StartPosition += NumSearchChars
            Else
                Exit While
            End If

        End While

        Return Count
    End Function
#End Region

#Region "ProgressDialog"
    ''' <summary>
    ''' Carries a conversion's settings and its destination files into the progress dialog through
    ''' its ProgressBarParameter base.
    ''' </summary>
    Private Class ConvertProgressParameter
        Inherits RenraRia.Dialoge.Progress.ProgressBar.ProgressBarParameter

        Public Param As ImageConvert.ParamStandard
        Public DestFiles() As FileInfo
    End Class
    ''' <summary>
    ''' Runs one conversion on its own thread, which the constructor starts at highest priority. The
    ''' worker converts SrcPicture with Param, stores the result for DstPicture, disposes the source
    ''' and then sets Ready. Callers must wait for Ready before reading DstPicture and must not use
    ''' the source picture afterwards.
    ''' </summary>
    Private Class ConvertThread
        Public Thread As System.Threading.Thread
        Private _DstPicture As RenraRia.Picture.Picture
        Public SrcPicture As RenraRia.Picture.Picture
        Public DstFileInfo As FileInfo
        Public Param As ImageConvert.ParamStandard
        Public Ready As Boolean = False

        Public Sub New(ByVal SrcPicture As RenraRia.Picture.Picture, ByVal Param As ImageConvert.ParamStandard)
            Thread = New System.Threading.Thread(AddressOf Run)
            Thread.Priority = System.Threading.ThreadPriority.Highest

            Me.Param = Param
            Me.SrcPicture = SrcPicture

            ' Param and SrcPicture are assigned before Start, so the worker already sees both when
            ' Run begins.
            Thread.Start()
        End Sub

        Public ReadOnly Property DstPicture As RenraRia.Picture.Picture
            Get
                Return _DstPicture
            End Get
        End Property

        Private Sub Run()
            _DstPicture = Param.Convert(SrcPicture)

            SrcPicture.Dispose()
            SrcPicture = Nothing

            ' Ready is set last, only after the result has been stored and the source released.
            Ready = True
        End Sub
    End Class
#End Region

    ''' <summary>
    ''' Links one picture-list window to the main thumbnail view, turning the file lists the window
    ''' emits into items in the view. When the window closes, both references are dropped, Closed
    ''' becomes True and FormClosed is raised so an owner can remove this entry. Call Close only
    ''' while the window is still open, because the reference is cleared when it closes.
    ''' </summary>
    Public Class PictureListEntry
        Private WithEvents _PictureList As frmPictureList
        Private WithEvents _MainView As Thumbnail.View
        Public Event FormClosed(p As PictureListEntry)
        Private _Closed As Boolean = False

        Public Sub New(PictureList As frmPictureList, View As Thumbnail.View)
            Me._MainView = View
            Me._PictureList = PictureList
            ' The WithEvents fields are set before Show, so the window's events are already
            ' handled when it appears.
            PictureList.Show()
        End Sub

        Private Sub PictureList_List(Files As FileInfo()) Handles _PictureList.List
            _MainView.CreateItems(Files)
        End Sub

        Private Sub PictureList_FormClosed(sender As System.Object, e As System.Windows.Forms.FormClosedEventArgs) Handles _PictureList.FormClosed
            _MainView = Nothing
            _PictureList = Nothing
            _Closed = True

            RaiseEvent FormClosed(Me)
        End Sub

        Public ReadOnly Property Closed As Boolean
            Get
                Return _Closed
            End Get
        End Property

        Public Sub Close()
            _PictureList.Close()
        End Sub
    End Class

    Private Delegate Function ConvertPictureDelegate(Source As RenraRia.Picture.Picture, Target As FileInfo, Scale As Boolean) As Boolean
    Private Delegate Sub TextDelegate(Text As String)
    Private Delegate Sub BooleanDelegate(Value As Boolean)
    Private Delegate Sub StringDelegate(Value As String)
    Private Delegate Sub VoidDelegate()

End Class
