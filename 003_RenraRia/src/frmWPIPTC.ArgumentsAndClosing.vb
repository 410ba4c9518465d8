#Region "Imports"

Imports System.Runtime.InteropServices
Imports WPManagedCodeDLL
Imports RenraRia
Imports RenraRia.MessageBox
Imports RenraRia.IPTC
Imports RenraRia.Language
Imports RenraRia.Exif
Imports RenraRia.Files
Imports RenraRia.Dialog
Imports RenraRia.Dialog.Routinen
Imports RenraRia.Initialization
Imports RenraRia.Initialization.Classes
Imports RenraRia.Dialog.Routinen.ComboBox
Imports RenraRia.Classes
Imports RenraRia.Control.BaseControls
Imports WinINIHandles = INI
Imports System.Drawing.Imaging
Imports System.IO

#End Region

Partial Public Class frmWPIPTC
    Inherits System.Windows.Forms.Form
    Implements RenraRia.Localization.ILocalizationResource

#Region "Controls"

#End Region

#Region "Variables"

#End Region

#Region "Properties"

    ''' <summary>
    ''' Settings object whose property section OnFormClosing writes and saves when the form closes.
    ''' </summary>
    Public ReadOnly Property WinInit As InitClasses
        Get
            Return Me.mv_WindowsINIT
        End Get
    End Property

    Public Property ProcAction As Boolean
        Set(value As Boolean)
            Me._ProcAction = value
        End Set
        Get
            Return Me._ProcAction
        End Get
    End Property

#Region "Neustart"

    ''' <summary>
    ''' Neustarteinstellung des Programms
    ''' </summary>
    ''' <value>Flag</value>
    ''' <returns>Aktuellen Zustand des Flags</returns>
    Public Property NewStart As Boolean
        Set(value As Boolean)
            Me._NewStart = value
        End Set
        Get
            Return Me._NewStart
        End Get
    End Property

#End Region

#End Region

#Region "Funktionen"

#Region "ByVal Command"

    ''' <summary>
    ''' Walks the alternative command line. Entries starting with "." are switches, and only ".poi:"
    ''' is handled: it names an INI image list whose section supplies file paths. Other entries are
    ''' sorted by extension. Four extensions open the GPS-track import dialog and are removed from
    ''' the command line, and everything else is kept as a file. Returns the kept files, and PopIn
    ''' receives the section name from a ".poi:" switch. The program ends when nothing is left.
    ''' </summary>
    Private Function AnalyseArguments(Optional ByRef PopIn As String = Nothing) As String()
        Dim InputArguments As System.Collections.Generic.List(Of String) = My.CommandLine.AlternativeCommandLine

        Dim FileFilter As New List(Of String)
        Dim DeleteFilter As New List(Of String)

        Try
            For i As Integer = 0 To InputArguments.Count - 1
                If InputArguments(i).StartsWith(".") Then
                    Dim Param As String = InputArguments(i)
                    Dim LowerParam As String = Param.ToLower

                    If LowerParam.StartsWith(".poi:") Then
                        ' The text from character 11 of the original, non-lowercased argument on
                        ' is taken as the path.
                        Dim HdlParam As String = Param.Substring(11)
                        Dim PopParam As String = ""

                        ' A text containing "Z" is split at square brackets into path and section
                        ' name. For example, "Zlist.ini[Sel]" splits into {"Zlist.ini", "Sel",
                        ' ""}, giving path "Zlist.ini" and section "Sel". Without "Z", the section
                        ' name stays "".
                        If HdlParam.Contains("Z") Then
                            With HdlParam.Split(New Char() {"["c, "]"c})
                                PopParam = .GetValue(1)
                                HdlParam = .GetValue(0)
                            End With
                        End If

                        ' PopIn is assigned whether or not a section name was found.
                        PopIn = PopParam

                        If IO.File.Exists(HdlParam) Then
                            Dim MyINIFile As New INI.FileBase(HdlParam)
                            Dim mSection As INI.Section
                            Dim mSelectedFiles() As String

                            ' Only a list file read without errors contributes. Each value of key
                            ' "H" in the section is kept if that file exists on disk, and the
                            ' others are dropped silently.
                            If MyINIFile.Error.Count = 0 Then
                                mSection = MyINIFile(PopParam, True)
                                mSection.INIType = WinINIHandles.Typ.FixFoto

                                mSelectedFiles = mSection.Values("H")

                                For o As Integer = 0 To mSelectedFiles.GetUpperBound(0)
                                    If IO.File.Exists(mSelectedFiles(o)) Then FileFilter.Add(mSelectedFiles(o))
                                Next
                            End If
                        Else
                            ' For a missing list file, OK drops the argument from the command line
                            ' and Cancel ends the program at once.
                            Select Case MessageBox.Message.Show( _
                                Me._Resources(ResourceIndex.CommandLineImageListFileNotFound) & "" & Param, _
                                Me._Resources(ResourceIndex.CommandLineTitle), _
                                MessageBox.eIcon.Exclamation, _
                                MessageBox.eButton.OkCancel, _
                                MessageBox.eButton.None, _
                                "")
                                Case eButton.Ok : DeleteFilter.Add(Param)
                                Case eButton.Cancel : [End]()
                            End Select
                        End If
                    End If
                Else
                    ' The extension is compared in lower case. The listed extensions are imported
                    ' by dlgGPSTracksImport, which is shown modally before the argument is marked
                    ' for removal.
                    Select Case IO.Path.GetExtension(InputArguments(i)).ToLower
                        Case "+ŪɮͧѠ", "*ůɭͦ", "*ŷɺ͵", "*Ũɯͭ"
                            Using GPSTracksImport As New dlgGPSTracksImport
                                GPSTracksImport.Import(InputArguments(i))
                                GPSTracksImport.ShowDialog(Me)

                                DeleteFilter.Add(InputArguments(i))
                            End Using
                        Case Else
                            FileFilter.Add(InputArguments(i))
                    End Select
                End If
            Next
        Catch Err As Exception
            ' An exception stops the scan of the remaining arguments. Its message is shown, and
            ' the files collected so far are still used.
            MsgBox(Err.Message, , "")
        End Try

        ' Marked arguments are removed from the stored command line only after the scan.
        For i As Integer = 0 To DeleteFilter.Count - 1
            Call My.CommandLine.AlternativeCommandLine.Remove(DeleteFilter(i))
        Next

        ' The program ends when no argument remains and no file was kept.
        If My.CommandLine.AlternativeCommandLine.Count = 0 And FileFilter.Count = 0 Then
            [End]()
        End If

        Return FileFilter.ToArray
    End Function

    ''' <summary>
    ''' Keeps the files that match the patterns, in input order. The patterns are combined once by
    ''' GenerateTestPattern, and each file is tested against the result. An empty Files array gives
    ''' an empty result.
    ''' </summary>
    Private Function FilterPatternArguments(ByVal Files As String(), ByVal Pattern As Thumbnail.View.PatternInfo()) As String()
        Dim i As Integer = -1
        Dim Filter As New List(Of String)
        Dim TestPatternText As String = Thumbnail.View.GenerateTestPattern(Pattern)

        For i = 0 To Files.GetUpperBound(0)
            If Thumbnail.View.TestPattern(Files(i), TestPatternText) Then
                Filter.Add(Files(i))
            End If
        Next

        Return Filter.ToArray
    End Function

#End Region

    ''' <summary>
    ''' Garbage Collection
    ''' </summary>
    Public Sub GarbageCollection()
        Try
            ' Forces a collection every 5 seconds until OnFormClosing sets
            ' _AbortGarbageCollection. The flag is checked after the sleep, so the loop may run up
            ' to about 5 seconds more after closing starts. A thread abort ends the loop silently.
            Do
                GC.Collect()
                System.Threading.Thread.Sleep(5000)
            Loop Until _AbortGarbageCollection
        Catch exT As System.Threading.ThreadAbortException
            'Nach Abbruch des Threads
        End Try
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        With Me
            If .ProcAction Then
            End If
        End With

        MyBase.WndProc(m)
    End Sub

    ''' <summary>
    ''' Runs after the form has closed. It disposes the program list if present and the form, then
    ''' aborts mv_Thread. When NewStart is set, it launches the executable again before ending the
    ''' process. End is tried twice, and a second failure is ignored.
    ''' </summary>
    Private Sub StartProgramExit(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.FormClosed
        'Programm und Thread beenden
        If Not (_tsPrograms Is Nothing) Then _tsPrograms.Dispose()
        Me.Dispose()
        Me.mv_Thread.Abort()
        If _NewStart Then Call Shell(System.Reflection.Assembly.GetExecutingAssembly.Location)
        Try
            'Programm beenden
            [End]()
        Catch
            Try
                'Erneuter versuch zu beenden
                [End]()
            Catch
                'Fehler...
            End Try
        End Try
    End Sub

#Region "Start- & Abbruchverhalten"

#Region "Abbruch"

    ''' <summary>
    ''' Unless _NoSave is set, the close can be vetoed. An open POI window always blocks it. An open
    ''' frmProcess blocks it unless that form is ready. Started programs still running block it,
    ''' except on Windows shutdown or Task Manager close. Only after all checks pass are handlers
    ''' detached, settings written and views saved or disposed. The final cleanup runs whenever the
    ''' close is not vetoed, with or without _NoSave.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(ByVal e As System.Windows.Forms.FormClosingEventArgs)
        If Not _NoSave Then
            For Each vForm As Form In My.Application.OpenForms
                If TryCast(vForm, POI) IsNot Nothing Then
                    Call MessageBox.Message.Show( _
                                                            Me._Resources(ResourceIndex.MessageClosePOIBeforeQuit), _
                                                            "", _
                                                            MessageBox.eIcon.Information, _
                                                            MessageBox.eButton.Ok, _
                                                            MessageBox.eButton.None, _
                                                            "")

                    e.Cancel = True
                    Exit Sub
                ElseIf TryCast(vForm, frmProcess) IsNot Nothing Then
                    Dim mForm As frmProcess = DirectCast(vForm, frmProcess)

                    ' On Windows shutdown the process window is told to stop. It then gets 21
                    ' rounds of message pumping with 50 ms sleeps (about 1 second) to become
                    ' ready. The close goes on even if it never does.
                    If e.CloseReason = CloseReason.WindowsShutDown Then
                        mForm.Stop()
                        For i As Integer = 0 To 20
                            Application.DoEvents()
                            System.Threading.Thread.Sleep(50)
                            If mForm.IsReady Then Exit For
                        Next
                    ElseIf Not mForm.IsReady Then
                        Call MessageBox.Message.Show( _
                                                                Me._Resources(ResourceIndex.MessageCloseProcessWindowBeforeQuit), _
                                                                "", _
                                                                MessageBox.eIcon.Information, _
                                                                MessageBox.eButton.Ok, _
                                                                MessageBox.eButton.None, _
                                                                "")

                        e.Cancel = True
                        Exit Sub
                    End If
                End If
            Next

            If _OnlyFilesCollapse Then SplitFile.Panel1Collapsed = False

            Call PictureListStop()

            If mv_ProgramStart.ProgramsAlive Then
                Select Case e.CloseReason
                    Case CloseReason.WindowsShutDown, _
                         CloseReason.TaskManagerClosing
                        'Keine Meldung!
                    Case Else
                        MessageBox.Message.Show( _
                                                    Me._Resources(ResourceIndex.WaitForOpenPrograms) & Environment.NewLine & String.Join(Environment.NewLine, mv_ProgramStart.ProgramNames), _
                                                    "", _
                                                    MessageBox.eIcon.Information, _
                                                    MessageBox.eButton.Ok, _
                                                    MessageBox.eButton.None, _
                                                    "")

                        e.Cancel = True
                        Exit Sub
                End Select
            End If

#Region "Eventhandler aufheben"

            ' Global mouse-wheel redirection and tool-strip handling are switched off before the
            ' views are disposed.
            RenraRia.Dialog.Routinen.MouseAction.MouseWheelRedirector.DetachByForm(Me)
            RenraRia.Dialog.Routinen.MouseAction.MouseWheelRedirector.Active = False

            RenraRia.Dialog.Routinen.ToolStripAction.Active = False

#End Region

            AppFunctions.AutoComplete = Nothing
            AppFunctions.IPTCFavorites = Nothing

            Call mv_Verbinder.CloseFile(Nothing)

#Region "INI Datei bearbeiten"

            ' Stores the expert-mode menu state under the menu's name. It also stores the name of
            ' the menu item held in tsbPrintEx.Tag, or deletes that key when the Tag is Nothing.
            ' Only then is the file saved.
            With mv_WindowsINIT.PropertySection
                .Key(mnuExpertMode.Name) = mnuExpertMode.Checked
                Select Case tsbPrintEx.Tag Is Nothing
                    Case True
                        Call .KeyDelete("")
                    Case False
                        .Key("") = DirectCast(tsbPrintEx.Tag, ToolStripMenuItem).Name
                End Select
            End With

            mv_WindowsINIT.Save()

#End Region

            mv_Verbinder.SaveAll()

            Call mv_BatchView.Dispose()
            Call mv_SearchView.Dispose()
            Call ViewFolder.SaveAll()
            Call mv_FileView.Dispose()
        End If

        Try
            ' A failure while disposing the log handler is ignored, and the field is cleared
            ' either way.
            _LogINIHandler.Dispose()
        Catch

        End Try
        _LogINIHandler = Nothing

        Call AppFunctions.DisposeVCardControl()
        Call AppFunctions.DisposeFTPControl()

        ' Lets the GarbageCollection loop finish after its current sleep.
        _AbortGarbageCollection = True

        MyBase.OnFormClosing(e)
    End Sub

#End Region

#End Region

#Region "Hauptmenü"

#Region "Datei"

    ''' <summary>
    ''' Resets the IPTC area: both panes of IPTCMaster are shown side by side, both table layouts
    ''' are reset, and each group box is opened at its manager minimum size, except grpCategory,
    ''' which is collapsed. DoInitNow is true only while a group is changed and is cleared in
    ''' Finally even if a setter throws.
    ''' </summary>
    Private Sub MenuDatei_DropDownOpening(ByVal sender As System.Object, ByVal e As System.EventArgs)
        With Me.IPTCMaster
            If .Panel1Collapsed Then .Panel1Collapsed = False
            If .Panel2Collapsed Then .Panel2Collapsed = False
            If .Orientation = Orientation.Horizontal Then .Orientation = Orientation.Vertical
        End With

        Try
            Me.tlpIPTCLeft.SuspendLayout()
            Me.tlpIPTCRight.SuspendLayout()

            Me.tlpIPTCLeft.ResetProperties()
            Me.tlpIPTCRight.ResetProperties()

            With Me.grpObject
                Try
                    .DoInitNow = True
                    .Collapsed = False
                    .Size = .ManagerMinimumSize
                Finally
                    .DoInitNow = False
                End Try
            End With

            With Me.grpHerkunft
                Try
                    .DoInitNow = True
                    .Collapsed = False
                    .Size = .ManagerMinimumSize
                Finally
                    .DoInitNow = False
                End Try
            End With

            With Me.grpSeek
                Try
                    .DoInitNow = True
                    .Collapsed = False
                    .Size = .ManagerMinimumSize
                Finally
                    .DoInitNow = False
                End Try
            End With

            With Me.grpSubjectCode
                Try
                    .DoInitNow = True
                    .Collapsed = False
                    .Size = .ManagerMinimumSize
                Finally
                    .DoInitNow = False
                End Try
            End With

            With Me.grpCategory
                Try
                    .DoInitNow = True
                    .Collapsed = True
                    .Size = .ManagerMinimumSize
                Finally
                    .DoInitNow = False
                End Try
            End With

            With Me.grpRights
                Try
                    .DoInitNow = True
                    .Collapsed = False
                    .Size = .ManagerMinimumSize
                Finally
                    .DoInitNow = False
                End Try
            End With

            Me.tlpIPTCLeft.PerformLayout()
            Me.tlpIPTCRight.PerformLayout()

            Me.grpObject.Manage()
            Me.grpSeek.Manage()
        Finally
            ' ResumeLayout(False) skips the pending layout. The layout runs in the explicit
            ' PerformLayout calls after the IPTC view's selection is cleared.
            Me.tlpIPTCLeft.ResumeLayout(False)
            Me.tlpIPTCRight.ResumeLayout(False)

            Call Me.mv_Verbinder.IPTCView().ClearSelection()

            Me.tlpIPTCLeft.PerformLayout()
            Me.tlpIPTCRight.PerformLayout()
        End Try
    End Sub

#End Region

#Region "Ansicht"

    Private Sub MenuDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuDetails.Click
        ViewList.View = View.Details
    End Sub

    Private Sub MenuListe_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuListe.Click
        ' In List and SmallIcon views, the first column is as wide as a small image plus 100
        ' pixels; for example, 16-pixel icons give 116.
        ViewList.View = View.List
        ViewList.Columns(0).Width = ViewList.SmallImageList.ImageSize.Width + 100
        ViewList.Refresh()
    End Sub

    Private Sub MenuSmallIcon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuSmallIcon.Click
        ViewList.View = View.SmallIcon
        ViewList.Columns(0).Width = ViewList.SmallImageList.ImageSize.Width + 100
        ViewList.Refresh()
    End Sub

    ''' <summary>
    ''' Runs when the view button is clicked. It hides the small-icon entry, unchecks every entry
    ''' and checks only the one matching the list's current view. Each drop-down item is cast to
    ''' ToolStripMenuItem.
    ''' </summary>
    Private Sub ToolFileAnsicht_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolFileAnsicht.Click
        MenuSmallIcon.Visible = False

        For Each Item As ToolStripMenuItem In ToolFileAnsicht.DropDownItems
            Item.Checked = False
        Next

        Select Case ViewList.View
            Case View.Details
                MenuDetails.Checked = True
            Case View.List
                MenuListe.Checked = True
            Case View.SmallIcon
                MenuSmallIcon.Checked = True
        End Select
    End Sub

#End Region

#End Region

#Region "Credit & Copyright"

    Private Sub btnCreditsCopyChar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreditsCopyChar.Click
        ' The character goes in at the position and selection length saved when the combo box last
        ' lost focus; clicking this button takes the focus away. Focus is then given back.
        RenraRia.Dialog.Routinen.ComboBox.InsertValue(txtcmbCredit, "¨", _CreditSelStart, _CreditSelLen)
        txtcmbCredit.Focus()
    End Sub

    Private Sub txtcmbCredit_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtcmbCredit.Leave
        With DirectCast(sender, System.Windows.Forms.ComboBox)
            _CreditSelStart = .SelectionStart
            _CreditSelLen = .SelectionLength
        End With
    End Sub

    ''' <summary>
    ''' Any text change resets the saved position and length to 0.
    ''' </summary>
    Private Sub txtcmbCredit_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtcmbCredit.TextChanged
        _CreditSelStart = 0
        _CreditSelLen = 0
    End Sub

    Private Sub btnCopyrightNoticeC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopyrightNoticeC.Click
        RenraRia.Dialog.Routinen.ComboBox.InsertValue(txtcmbCopyrightNotice, "¨", _CopyrightSelStart, _CopyrightSelLen)
        txtcmbCopyrightNotice.Focus()
    End Sub

    Private Sub txtcmbCopyrightNotice_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtcmbCopyrightNotice.Leave
        With DirectCast(sender, System.Windows.Forms.ComboBox)
            _CopyrightSelStart = .SelectionStart
            _CopyrightSelLen = .SelectionLength
        End With
    End Sub

    Private Sub txtcmbCopyrightNotice_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtcmbCopyrightNotice.TextChanged
        _CopyrightSelStart = 0
        _CopyrightSelLen = 0
    End Sub

#End Region

#End Region

End Class
