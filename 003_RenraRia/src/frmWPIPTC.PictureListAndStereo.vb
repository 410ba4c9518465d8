Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports RenraRia.Dialog.Routinen
Imports RenraRia.Picture

Partial Public Class frmWPIPTC
    Inherits Form
    Implements RenraRia.Localization.ILocalizationResource

#Region "Thumbnail, Batchedit SearchForm"



#End Region


#Region "Eventhandler"

    ''' <summary>
    ''' Adds one search condition to the search view for each selected supplemental category. Each
    ''' condition requires the IPTC field to hold that item's value.
    ''' </summary>
    Private Sub cmdSearchAddSCategories_Click(sender As Object, e As EventArgs) Handles btnSearchAddSCategories.Click
        Dim AnzahlListeneinträge As Integer = Me.lstSupplementalCategories.SelectedIndices.Count
        ' With nothing selected, the empty Case Else runs and no condition is added.
        Select Case AnzahlListeneinträge
            Case > 0
                Dim ORSuche, FirstRun As Boolean
                Dim Suchelement As Search.SearchIPTC
                Dim Count As Integer
                ORSuche = False
                FirstRun = True
                ' Count runs over positions in the selection, not over list indices;
                ' SelectedIndices(Count) turns each position into the index of the selected item.
                For Count = 0 To Me.lstSupplementalCategories.SelectedIndices.Count - 1
                    Suchelement = New Search.SearchIPTC
                    If ORSuche Then                                                     'Suchverknüpfung setzen
                        If FirstRun = True Then                                     'Das erste Verknüpfungssymbol wird in der ersten Prozedur gesetzt
                            Suchelement.Link = Search.SearchBoolean.AND 'Damit es immer etwas zu suchen gibt
                            FirstRun = False
                        Else
                            Suchelement.Link = Search.SearchBoolean.OR
                            ORSuche = True
                        End If
                    End If

                    Suchelement.FindIt = Search.SearchFind.True
                    ' Binary comparison matches case-sensitively, so a category differing only in
                    ' letter case does not match.
                    Suchelement.Compare = CompareMethod.Binary
                    Suchelement.Variable = qi.gdo("Supplemental Categories")
                    ' Every item in lstSupplementalCategories must be a WPListItem; an item of
                    ' another type makes the DirectCast throw an InvalidCastException.
                    Suchelement.Value = DirectCast(Me.lstSupplementalCategories.Items(Me.lstSupplementalCategories.SelectedIndices(Count)), RenraRia.Dialog.Routinen.ListBasics.WPListItem).Value

                    ' Conditions are added one at a time, so selecting three categories adds three
                    ' separate entries to mv_SearchView.
                    mv_SearchView.SearchAdd(Suchelement)
                Next
            Case Else 'kein Text angegeben
        End Select
    End Sub

    ''' <summary>
    ''' Works like the supplemental category search, but reads lstSubjectReference. It sets no
    ''' Compare, so each element keeps its default comparison.
    ''' </summary>
    Private Sub cmdSearchSubjectCode_Click(sender As Object, e As EventArgs) Handles btnSearchSubjectCode.Click
        Dim AnzahlListeneinträge As Integer = Me.lstSubjectReference.SelectedIndices.Count
        Select Case AnzahlListeneinträge
            Case > 0
                Dim ORSuche, FirstRun As Boolean
                Dim Suchelement As Search.SearchIPTC
                Dim Count As Integer
                ORSuche = False
                FirstRun = True
                For Count = 0 To Me.lstSubjectReference.SelectedIndices.Count - 1
                    Suchelement = New Search.SearchIPTC
                    If ORSuche Then                                                     'Suchverknüpfung setzen
                        If FirstRun = True Then                                     'Das erste Verknüpfungssymbol wird in der ersten Prozedur gesetzt
                            Suchelement.Link = Search.SearchBoolean.AND 'Damit es immer etwas zu suchen gibt
                            FirstRun = False
                        Else
                            Suchelement.Link = Search.SearchBoolean.OR
                            ORSuche = True
                        End If
                    End If

                    Suchelement.FindIt = Search.SearchFind.True
                    Suchelement.Variable = qi.gdo("Subject Reference")
                    ' The search value is the subject item's Code, so the search matches the code
                    ' stored in the field and not the text shown in the list.
                    Suchelement.Value = DirectCast(Me.lstSubjectReference.Items(Me.lstSubjectReference.SelectedIndices(Count)), IPTCSubjectCode.SubjectCodeItem).Code

                    mv_SearchView.SearchAdd(Suchelement)
                Next
            Case Else 'kein Text angegeben
        End Select
    End Sub

    ''' <summary>
    ''' Only the first SplitterMoving event of a drag records _StartPos. mv_MoveStarted blocks the
    ''' later events, so _StartPos keeps the distance from before the drag began.
    ''' </summary>
    Private Sub SplitMaster_SplitterMoving(sender As Object, m As SplitterCancelEventArgs) Handles SplitMaster.SplitterMoving
        If mv_MoveStarted = True Then Exit Sub
        'statt Pfeiltaste als Startwert den Wert der Maztaste verwenden
        mv_MoveStarted = True
        _StartPos = SplitMaster.SplitterDistance
    End Sub

    Private Sub SplitMaster_SplitterMoved(sender As Object, m As SplitterEventArgs) Handles SplitMaster.SplitterMoved
        ' Without Ctrl held, the drag is an ordinary splitter move. The state is reset so the next
        ' drag records a fresh start position.
        If (Control.ModifierKeys And Keys.Control) = CType(0, Keys) Then
            mv_MoveStarted = False
            _StartPos = -1
            Exit Sub
        End If

        ' The splitter ended where it started, so there is no width change to apply.
        If _StartPos = SplitMaster.SplitterDistance Then
            mv_MoveStarted = False
            _StartPos = -1
            Exit Sub
        End If
        ' A negative _StartPos means no start was recorded for this drag, so the width change
        ' cannot be computed.
        If _StartPos < 0 Then
            mv_MoveStarted = False
            _StartPos = -1
            Exit Sub
        End If

        ' Example: with a start of 300 and a final distance of 350, Delta is 50 and the form
        ' becomes 50 pixels wider. Dragging left gives a negative Delta and narrows the form.
        Dim Delta As Integer = SplitMaster.SplitterDistance - _StartPos

        Try
            TabControl.SuspendLayout()

            ' Docking is switched off while the form width changes and restored afterwards, so the
            ' container is laid out again against the final form size.
            SplitMaster.Dock = DockStyle.None
            Me.Size = New Size((Me.Width + Delta), Me.Height)
            SplitMaster.Dock = DockStyle.Fill

            TabControl.ResumeLayout()
        Finally
            ' The Finally block resets the drag state even if resizing throws, so the next drag
            ' never reuses an old start position.
            mv_MoveStarted = False
            _StartPos = -1
        End Try
    End Sub

    ''' <summary>
    ''' Keeps cmdExplore checked exactly while Panel1 of SplitFile is visible. _OnlyFilesCollapse is
    ''' cleared on any collapse change.
    ''' </summary>
    Private Sub SplitFile_CollapseStateChanged(ByVal sender As WPSplitContainer, ByVal e As WPSplitContainer.WPSplitContainerCollapseEventArgs) Handles SplitFile.CollapseStateChanged
        cmdExplore.Checked = Not sender.Panel1Collapsed
        If _OnlyFilesCollapse Then _OnlyFilesCollapse = False
    End Sub

    ''' <summary>
    ''' The toolbar button and the menu item share this handler; both pass mv_FileView as the view
    ''' the dialog works on.
    ''' </summary>
    Private Sub mvsclLoad_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbPicListLoad.Click, tsmFile_PictureListLoad.Click
        IxteRio.Forms.ImportImageListDialogs.Load(mv_FileView, Nothing, Nothing, Nothing, False)
    End Sub

    ''' <summary>
    ''' Save uses the same file view as Load, so the list that is saved is the one currently shown.
    ''' </summary>
    Private Sub mvsclSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbPicListSave.Click, tsmFile_PictureListSave.Click
        IxteRio.Forms.ImportImageListDialogs.Save(mv_FileView, Nothing, Nothing, Nothing, False, False, False)
    End Sub

    ''' <summary>
    ''' Opens a batch form
    '''  in griditemedit modus
    ''' </summary>
    Private Sub BatchEditTab_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsmFile_PictureListWork.Click, tsbPicListWork.Click
        Dim Section As INI.Section
        Dim iniPropertyFile = AppFunctions.PropertyFile
        Dim SearchSection As String = qi.gdo("")
        Dim iniTextPropertyFile As String = Nothing
        Dim iniImagePropertyFile As String = Nothing

        ' If the section is missing, both template names stay Nothing and frmPictureList receives
        ' Nothing for them.
        If iniPropertyFile.SectionExists(SearchSection) Then
            Section = iniPropertyFile.Item(SearchSection, True)
            iniTextPropertyFile = Section.KeyExt(qi.gdo("<"), qi.gdo("TextTemplate"))
            iniImagePropertyFile = Section.KeyExt(qi.gdo("<"), qi.gdo("ImageTemplate"))
            Section = Nothing
        End If

        'Call the PictureListHandler
        PictureListStart(New frmPictureList(Me, iniTextPropertyFile, iniImagePropertyFile))
    End Sub

    ''' <summary>
    ''' The new form is wrapped with the file view in a PictureListEntry and kept in
    ''' _PictureListView. The entry stays in the list until its FormClosed event removes it, so
    ''' PictureListStop can reach every open list.
    ''' </summary>
    Private Sub PictureListStart(ByVal BatchForm As frmPictureList)
        Dim NewPL As New PictureListEntry(BatchForm, mv_FileView)
        AddHandler NewPL.FormClosed, AddressOf PictureListFormClosed
        _PictureListView.Add(NewPL)
    End Sub

    ''' <summary>
    ''' Receives the entry whose form closed. A Nothing entry is ignored.
    ''' </summary>
    Private Sub PictureListFormClosed(ByVal PL As PictureListEntry)
        If PL Is Nothing Then Exit Sub
        RemoveHandler PL.FormClosed, AddressOf PictureListFormClosed 'Event nur einmal abfeuern. Sonst kommt es zum doppelten handling
        SyncLock _PictureListChangeSync
            _PictureListView.Remove(PL)
        End SyncLock
        PL = Nothing
    End Sub


    ''' <summary>
    ''' Closes all open picture lists. If Close raises FormClosed at once, PictureListFormClosed
    ''' removes that entry from _PictureListView; counting down keeps the indices still to be
    ''' visited valid.
    ''' </summary>
    Public Sub PictureListStop()
        For ic As Integer = _PictureListView.Count - 1 To 0 Step -1
            ' An exception from one Close is swallowed, so the remaining entries are still closed.
            Try
                _PictureListView.Item(ic).Close()
            Catch ex As Exception
            End Try
        Next
    End Sub


    ''' <summary>
    ''' Hands the paths to the file view with Nothing as the second argument.
    ''' </summary>
    Private Sub CreateImageTreeView(ByVal Files() As String)
        mv_FileView.CreateItems(Files, Nothing)
    End Sub

#End Region


    Private Sub CharSetChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripIPTCCharSet.SelectedIndexChanged
        ' Static keeps the combo box's own tooltip across calls, so it can be restored when the
        ' selection is cleared.
        Static TmpTooltip As String

        With DirectCast(sender, ToolStripWPComboBox)
            ' The tooltip is captured only while TmpTooltip is empty; later calls therefore do not
            ' capture the extended text and nest it again.
            If String.IsNullOrEmpty(TmpTooltip) Then TmpTooltip = .ToolTipText
            Select Case .SelectedIndex
                Case -1
                    .ToolTipText = TmpTooltip
                Case Else
                    ' Example: selecting a charset shown as "X" gives the current-charset message,
                    ' then "X", a blank line, and the original tooltip.
                    .ToolTipText = _Resources(ResourceIndex.MessageCurrentCharSet) & .GetItemText(.SelectedItem) & Environment.NewLine & Environment.NewLine & TmpTooltip
            End Select

        End With
    End Sub

    ''' <summary>
    ''' Both settings are set on types, not on this form, so the choice applies to every later EXIF
    ''' write in the program until the button is toggled again.
    ''' </summary>
    Private Sub UTF8CodingToggled(sender As Object, e As EventArgs) Handles btnUTF8.CheckedChanged
        With DirectCast(sender, System.Windows.Forms.ToolStripButton)
            Select Case .Checked
                Case True
                    AppFunctions.ExifWriteSupport = AppFunctions.ExifCharSet.UTF8
                    RenraRia.Picture.Picture.UseGlobalEXIF3UTFTagTypes = True
                Case Else
                    AppFunctions.ExifWriteSupport = AppFunctions.ExifCharSet.System
                    RenraRia.Picture.Picture.UseGlobalEXIF3UTFTagTypes = False
            End Select
        End With
    End Sub

#Region "3D Form"

    ''' <summary>
    ''' WithEvents lets FormClosing be handled below. The field is Nothing while no stereo form
    ''' exists.
    ''' </summary>
    Private WithEvents _3DImageWork As frmStereo

    ''' <summary>
    ''' Creates a new form when none exists or the previous one was disposed, and shows a hidden one
    ''' again. The menu item is disabled until the form closes, so only one stereo form is open at a
    ''' time.
    ''' </summary>
    Private Sub CreateStereogram(sender As Object, e As EventArgs) Handles tsm3DImageCreate.Click
        If _3DImageWork Is Nothing Then
            _3DImageWork = New frmStereo(mv_FileView)
            _3DImageWork.Show(Me)
        ElseIf _3DImageWork.IsDisposed = True Then
            _3DImageWork = New frmStereo(mv_FileView)
            _3DImageWork.Show(Me)
        ElseIf _3DImageWork.Visible = False Then
            _3DImageWork.Show(Me)
        End If
        tsm3DImageCreate.Enabled = False
    End Sub

    ''' <summary>
    ''' Disposing and clearing the field here makes the next menu click build a new form.
    ''' Re-enabling the menu item allows that click.
    ''' </summary>
    Private Sub _3DImageWork_FormClosing(sender As Object, e As FormClosingEventArgs) Handles _3DImageWork.FormClosing
        _3DImageWork.Dispose()
        _3DImageWork = Nothing
        tsm3DImageCreate.Enabled = True
    End Sub

#End Region

#Region "Stereo Picture Fabric"

    ''' <summary>
    ''' Writes a file into a folder under PropertyPath, with lines that include the executable path
    ''' and a stub path, then opens that file through the shell. The folder creation, the removal of
    ''' the old file and the writing each end the method with a message on their first failure.
    ''' </summary>
    Private Sub btnStereoFile_Click(sender As Object, e As EventArgs) Handles tsmPictureRegister.Click
        Dim FilePath As String = AppFunctions.PropertyPath & qi.gdo("")
        Dim ErrorTitle As String = _Resources(ResourceIndex.MessageRegisterTitle)
        Dim ErrorFindingApplication As String = _Resources(ResourceIndex.MessageRegisterErrorMsg)
        'registry file path
        If Directory.Exists(FilePath) = False Then
            Try
                Directory.CreateDirectory(FilePath)
            Catch
                RenraRia.MessageBox.Message.Show(_Resources(ResourceIndex.MessageRegisterPathCouldNotGenerated) & String.Format(ErrorFindingApplication, Environment.NewLine, FilePath), ErrorTitle, RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, String.Empty)
                Exit Sub
            End Try
        End If
        'find and delete the previous file
        FilePath = FilePath & qi.gdo("")
        If File.Exists(FilePath) = True Then
            Try
                File.Delete(FilePath)
            Catch
                RenraRia.MessageBox.Message.Show(_Resources(ResourceIndex.MessageRegisterOldRegFileCouldNotRemoved) & String.Format(ErrorFindingApplication, Environment.NewLine, FilePath), ErrorTitle, RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, String.Empty)
                Exit Sub
            End Try
        End If
        'creat registry file
        Try
            Dim ApplicationPath As String = Application.ExecutablePath
            ' If a stub file exists next to the executable, its path is written with the same
            ' character substitution and a suffix. Otherwise the executable path plus a suffix
            ' stands in for it.
            Dim ApplicationStub As String = IO.Path.GetDirectoryName(ApplicationPath) & qi.gdo("")
            'wenn Sonderzeichen dietes Entsprechnis ersetzt werden müssen, müssen auch alle anderne beahdelt werden
            ApplicationPath = ApplicationPath.Replace(qi.gdo("]"), qi.gdo("^ŝ"))
            If File.Exists(ApplicationStub) Then
                ApplicationStub = ApplicationStub.Replace(qi.gdo("]"), qi.gdo("^ŝ")) & qi.gdo("#ħȰ")
            Else
                ApplicationStub = ApplicationPath & qi.gdo("")
            End If
            ' Append False overwrites any existing file, and the text is written in
            ' Encoding.Default.
            Using FileWriter As New StreamWriter(FilePath, False, Encoding.Default)
                With FileWriter
                    .WriteLine(qi.gdo(""))
                    .WriteLine(qi.gdo(""))
                    .WriteLine(qi.gdo(""))
                    .WriteLine(qi.gdo(""))
                    .WriteLine(qi.gdo(""))
                    .WriteLine(qi.gdo("CĿȣ") & ApplicationPath & qi.gdo("/Ĳȣ"))
                    .WriteLine(qi.gdo(""))
                    .WriteLine(qi.gdo(""))
                    .WriteLine(qi.gdo(""))
                    .WriteLine(qi.gdo(""))
                    .WriteLine(qi.gdo(""))
                    .WriteLine(qi.gdo(""))
                    .WriteLine(qi.gdo("CĿȣ") & ApplicationStub & qi.gdo("#"))
                    .WriteLine(qi.gdo(""))
                    .WriteLine(qi.gdo(""))
                    .WriteLine(qi.gdo(""))
                    .WriteLine(qi.gdo("") & ApplicationPath & qi.gdo("/Ĳȣ"))
                    .WriteLine(qi.gdo(""))
                    .WriteLine(qi.gdo(""))
                    .WriteLine(qi.gdo(""))
                    .WriteLine(qi.gdo(""))
                    .WriteLine(qi.gdo(""))
                    .WriteLine(qi.gdo(""))
                    .Close()
                End With
            End Using
        Catch
            RenraRia.MessageBox.Message.Show(_Resources(ResourceIndex.MessageRegisterCouldNotCreateRegFile) & String.Format(ErrorFindingApplication, Environment.NewLine, FilePath), ErrorTitle, RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, String.Empty)
            Exit Sub
        End Try

        ' UseShellExecute hands the file to the program that Windows associates with its type.
        ' ErrorDialog shows the system error dialog if that fails, and exceptions from Start are
        ' reported with their message.
        Try
            Dim RegFileInfo As New Process
            With RegFileInfo.StartInfo
                .UseShellExecute = True
                .FileName = FilePath
                .CreateNoWindow = False
                .ErrorDialog = True
            End With
            RegFileInfo.Start()
        Catch ex As Exception
            RenraRia.MessageBox.Message.Show(Me, ex.Message, ErrorTitle, RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, String.Empty)
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same folder, delete, write and open steps as the register handler, but writes a
    ''' fixed set of lines that contain no path.
    ''' </summary>
    Private Sub btnDeStereoFile_Click(sender As Object, e As EventArgs) Handles tsmPictureDeRegister.Click
        Dim FilePath As String = AppFunctions.PropertyPath & qi.gdo("")
        Dim ErrorTitle As String = _Resources(ResourceIndex.MessageRegisterRemoveTitle)
        Dim ErrorFindingApplication As String = _Resources(ResourceIndex.MessageRegisterRemoveErrorMsg)
        'registry file path
        If Directory.Exists(FilePath) = False Then
            Try
                Directory.CreateDirectory(FilePath)
            Catch
                RenraRia.MessageBox.Message.Show(_Resources(ResourceIndex.MessageRegisterPathCouldNotGenerated) & String.Format(ErrorFindingApplication, Environment.NewLine, FilePath), ErrorTitle, RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, String.Empty)
                Exit Sub
            End Try
        End If
        'find and delete the previous file
        FilePath = FilePath & qi.gdo("")
        If File.Exists(FilePath) = True Then
            Try
                File.Delete(FilePath)
            Catch
                RenraRia.MessageBox.Message.Show(_Resources(ResourceIndex.MessageRegisterOldRegFileCouldNotRemoved) & String.Format(ErrorFindingApplication, Environment.NewLine, FilePath), ErrorTitle, RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, String.Empty)
                Exit Sub
            End Try
        End If
        'creat registry file
        Try
            Dim ApplicationPath As String = Application.ExecutablePath.Replace(qi.gdo("]"), qi.gdo("^ŝ"))
            Using FileWriter As New StreamWriter(FilePath, False, Encoding.Default)
                With FileWriter
                    .WriteLine(qi.gdo(""))
                    .WriteLine(qi.gdo(""))
                    .WriteLine(qi.gdo(""))
                    .WriteLine(qi.gdo(""))
                    .WriteLine(qi.gdo(""))
                    .WriteLine(qi.gdo(""))
                    .WriteLine(qi.gdo(""))
                    .WriteLine(qi.gdo(""))
                    .Close()
                End With
            End Using
        Catch
            RenraRia.MessageBox.Message.Show(_Resources(ResourceIndex.MessageRegisterCouldNotCreateRegFile) & String.Format(ErrorFindingApplication, Environment.NewLine, FilePath), ErrorTitle, RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, String.Empty)
            Exit Sub
        End Try

        Try
            Dim RegFileInfo As New Process
            With RegFileInfo.StartInfo
                .UseShellExecute = True
                .FileName = FilePath
                .CreateNoWindow = False
                .ErrorDialog = True
            End With
            RegFileInfo.Start()
        Catch ex As Exception
            RenraRia.MessageBox.Message.Show(ex.Message, ErrorTitle, RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, String.Empty)
        End Try
    End Sub

#End Region

#Region "POI"

    ''' <summary>
    ''' Each click opens a further POI window that shares this form's file, batch and search views.
    ''' There is no single-instance check.
    ''' </summary>
    Private Sub tsbPOI_Click(sender As Object, e As EventArgs) Handles tsbPOI.Click
        Dim POInfo As New POI(mv_FileView)
        POInfo.BatchView = mv_BatchView
        POInfo.SearchView = mv_SearchView
        POInfo.Show(Me)
    End Sub

#End Region

#Region "Time Change Dialog"

    ''' <summary>
    ''' Nothing while no time dialog exists. FormClosed clears it.
    ''' </summary>
    Private WithEvents mv_DlgTime As frmTimeSerialEdit

    ''' <summary>
    ''' Unchecking the button closes the dialog. Checking it creates the dialog if it is missing or
    ''' disposed, and configures and shows it only when it is not yet visible.
    ''' </summary>
    Private Sub mtbtnStayOnTop_CheckedChanged(here As Object, e As EventArgs) Handles tsbTimeSet.CheckedChanged
        Const ToggleOn As Boolean = True

        Select Case tsbTimeSet.Checked
            ' Case Not ToggleOn is Case False, since ToggleOn is a constant True.
            Case Not ToggleOn
                If mv_DlgTime IsNot Nothing Then
                    Try
                        mv_DlgTime.Close()
                    Catch
                        'Prozess nicht vorhanden
                    End Try
                End If
            Case ToggleOn
                If mv_DlgTime Is Nothing OrElse mv_DlgTime.IsDisposed Then mv_DlgTime = New frmTimeSerialEdit
                ' Settings are applied only to a hidden dialog, so checking the button while it is
                ' shown does not reset it.
                If mv_DlgTime.Visible = False Then
                    mv_DlgTime.TopMost = True
                    mv_DlgTime.ExpertMode(False)
                    mv_DlgTime.FileSource = mv_FileView
                    mv_DlgTime.FormParent = Me
                    mv_DlgTime.SaveShow()
                End If
        End Select
    End Sub

    Private Sub mv_DlgTime_FormClosing(sender As Object, e As FormClosingEventArgs) Handles mv_DlgTime.FormClosing

    End Sub

    Private Sub mv_DlgTime_Closed(ByVal Sender As Object, e As FormClosedEventArgs) Handles mv_DlgTime.FormClosed
        mv_DlgTime.Dispose()
        mv_DlgTime = Nothing
        ' Clearing Checked raises CheckedChanged. Because mv_DlgTime is already Nothing, that
        ' handler's close branch does nothing, which avoids a second Close.
        tsbTimeSet.Checked = False
    End Sub


#End Region


    ''' <summary>
    ''' Opens a new non-modal camera profile dialog, owned by this form, on each click.
    ''' </summary>
    Private Sub CameraProfiles(sender As Object, e As EventArgs) Handles tsmCameraProfiles.Click
        Dim CameraProfileView As New dlgCameraProfiles(mv_FileView)
        CameraProfileView.Show(Me)
    End Sub


#Region "GPSimport"

    ''' <summary>
    ''' The dialog runs modally, and the Finally block disposes it even if ShowDialog throws.
    ''' </summary>
    Private Sub GPSTracksImport(sender As Object, e As EventArgs) Handles GPSTracksToolStripMenuItem.Click
        With New dlgGPSTracksImport
            Try
                .ShowDialog(Me)
            Finally
                .Dispose()
            End Try

        End With
    End Sub

#End Region

End Class
