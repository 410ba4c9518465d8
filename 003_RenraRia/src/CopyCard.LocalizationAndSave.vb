Imports System.IO
Imports Microsoft.WindowsAPICodePack.Dialogs
Imports System.ComponentModel
Imports Microsoft.WindowsAPICodePack.Taskbar
Imports RenraRia.Localization
Imports RenraRia.Initialization
Imports INI
Imports RenraRia
Imports RenraRia.MessageBox

Partial Public Class CopyCard
    Inherits System.Windows.Forms.Form
    Implements ILocalizationResource


#Region "Variablen"
#End Region

#Region "Localization"

    ''' <summary>
    ''' Builds the text table for the running culture and refreshes _LocalizationBase from
    ''' LocalizationBase.LanguageResource on every call. If a section exists for this culture and
    ''' _ResourceClassName, the table is read from it using the ResourceIndex names together with
    ''' the built-in table. Otherwise the built-in table is returned.
    ''' </summary>
    Private Shared Function LoadResources() As String()
        _LocalizationBase = LocalizationBase.LanguageResource
        Dim Section As Section

        Dim CurrentCultureName = My.Application.Culture.Name
        If _LocalizationBase IsNot Nothing Then
            Section = _LocalizationBase.LoadResourceDataSection(CurrentCultureName, _ResourceClassName)
            If Section IsNot Nothing Then
                _CurrentCultureName = CurrentCultureName
                ' Nothing is passed as the language so that the culture name just stored is not
                ' overwritten.
                Return LanguageResourceBase.LoadLocalizationFromSection(Section, System.Enum.GetNames(GetType(ResourceIndex)),
                                                                        GetLocalResources(CurrentCultureName, Nothing))
            End If
        End If
        ' Passing the shared field ByRef lets GetLocalResources set _CurrentCultureName to the
        ' culture of the table it picked.
        Return GetLocalResources(CurrentCultureName, _CurrentCultureName)
    End Function

    ''' <summary>
    ''' The names are the ResourceIndex members in declaration order, which matches the positions in
    ''' the text table.
    ''' </summary>
    Public Shared Shadows Function ResourceNames() As String()
        Return System.Enum.GetNames(GetType(ResourceIndex))
    End Function

    Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    ''' <summary>
    ''' Two cultures are reported: "de" and the empty name. GetCurrentCultureName also returns the
    ''' empty name for any culture that does not start with "de".
    ''' </summary>
    Private Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
        Return New String() {"de", ""}
    End Function

    Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
        ' Until a culture has been set, the application culture is mapped onto these two names.
        ' For example, "de-DE" or "de-AT" give "de", while "en-US" gives the empty name.
        If _CurrentCultureName Is Nothing Then
            If My.Application.Culture.Name.StartsWith("de") Then Return "de" Else Return ""
        End If
        Return _CurrentCultureName
    End Function

    ''' <summary>
    ''' CultureName is not consulted here. With no loaded table, the built-in table for the current
    ''' culture is handed out. Otherwise a copy of _Resources is handed out, so the caller can edit
    ''' Values without changing the live table. Returns True in every case.
    ''' </summary>
    Private Function GetCultureData(ByVal CultureName As String, ByRef ResourceNames As String(), ByRef Values As String()) As Boolean Implements ILocalizationResource.GetCultureData
        ResourceNames = System.Enum.GetNames(GetType(ResourceIndex))
        If _Resources Is Nothing Then
            Dim CurrentName As String = GetCurrentCultureName()
            Values = GetLocalResources(CurrentName, Nothing)
        Else
            Values = CType(_Resources.Clone, String())
        End If
        Return True
    End Function

    ''' <summary>
    ''' Starts from the built-in table for CultureName and overwrites only entries whose name parses
    ''' as a ResourceIndex member. Unknown names are skipped, and entries that are not supplied keep
    ''' their built-in text. For example, names {"NoSelection"} with values {"x"} set position 20 to
    ''' "x". Values is read at the same positions as ResourceNames, so it needs at least as many
    ''' entries.
    ''' </summary>
    Private Function SetCultureData(ByVal CultureName As String, ByVal ResourceNames As String(), ByVal Values As String()) As Boolean Implements ILocalizationResource.SetCultureData
        Dim NewResourceNames As String() = System.Enum.GetNames(GetType(ResourceIndex))
        Dim NewValues As String() = GetLocalResources(CultureName, Nothing)

        For i As Integer = 0 To ResourceNames.GetUpperBound(0)
            Dim Index As ResourceIndex
            If System.Enum.TryParse(ResourceNames(i), Index) = False Then Continue For
            NewValues(Index) = Values(i)
        Next

        ' The culture and table are replaced only after the whole array has been built.
        _CurrentCultureName = CultureName
        _Resources = NewValues
        Return True
    End Function

    ''' <summary>
    ''' Switches the live table to CultureName. A section from the language resource base is used
    ''' when it yields a table. Otherwise the built-in table is chosen by CultureName, and
    ''' _CurrentCultureName receives its culture.
    ''' </summary>
    Private Sub SetCurrentCultureName(ByVal CultureName As String) Implements ILocalizationResource.SetCurrentCultureName
        If _LocalizationBase IsNot Nothing Then
            Dim Section As Section = _LocalizationBase.LoadResourceDataSection(CultureName, GetResourceClassName())
            If Section IsNot Nothing Then
                _Resources = LanguageResourceBase.LoadLocalizationFromSection(Section, System.Enum.GetNames(GetType(ResourceIndex)),
                                                                              GetLocalResources("", Nothing))
                ' A Nothing result leaves the culture unchanged and falls through to the built-in
                ' table.
                If _Resources IsNot Nothing Then
                    _CurrentCultureName = CultureName
                    Exit Sub
                End If
            End If
        End If
        _Resources = GetLocalResources(CultureName, _CurrentCultureName)
    End Sub
#End Region

    ''' <summary>
    ''' Handles every message-box show and hide raised while the form is loaded. On show it saves
    ''' TopMost, clears it so the dialog can appear above this form, and records the dialog in
    ''' _MessageBox. On hide it restores TopMost and clears _MessageBox.
    ''' </summary>
    Private Sub MessageShow(ByVal Self As dlgMessage, ByVal e As Message.MessageEventArgs)
        ' Static keeps the saved TopMost value from the show call until the matching hide call. A
        ' second show before a hide overwrites it.
        Static _TopMostStatus As Boolean
        Select Case e.Visible
            Case True
                _TopMostStatus = TopMost
                TopMost = False
                _MessageBox = Self
            Case False
                TopMost = _TopMostStatus
                _MessageBox = Nothing
        End Select
    End Sub

    ''' <summary>
    ''' Records window handles in the "CopyCard" section of CopyCard.ini, each with its opening
    ''' time. It first drops stale entries, then stores the first open frmWPIPTC form's handle and
    ''' this form's handle with the current time. The file is saved before the base OnLoad raises
    ''' Load.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As System.EventArgs)
        AddHandler RenraRia.MessageBox.Message.MessageShow, AddressOf MessageShow
        Dim Path As String = AppFunctions.PropertyPath() & System.IO.Path.DirectorySeparatorChar & "CopyCard.ini"
        ' A missing file is first created through a throwaway FileBase, so the following
        ' constructor opens an existing file.
        If System.IO.File.Exists(Path) = False Then
            _ProtokollINI = New FileBase
            _ProtokollINI.Create(Path)
            _ProtokollINI = Nothing
        End If
        _ProtokollINI = New FileBase(Path)
        _ProtokollINI.AutoLoad = True
        _ProtokollINI.SectionAddIfNotExist("CopyCard", True)
        With _ProtokollINI.Item("CopyCard", True)
            Dim InvokeTime As Date = Now
            Dim iList As New List(Of INI.Key)

            For Each kvp In .Keys
                ' The check is symmetric, so stamps in the past and in the future both count.
                ' DateDiff counts hour boundaries crossed, so 10:59 against 12:00 already gives 2
                ' and the key is removed. A value that CDate cannot parse raises an exception out
                ' of OnLoad.
                If Math.Abs(DateDiff(DateInterval.Hour, InvokeTime, CDate(kvp.Value))) >= 2 Then
                    ' Stale keys are collected first and deleted afterwards, so the Keys
                    ' collection is not changed while it is being enumerated.
                    iList.Add(kvp)
                End If
            Next
            For Each kvp As Key In iList
                .KeyDelete(kvp)
            Next
            ' Only the first frmWPIPTC found is stamped, because the loop exits there.
            For Each Application As Form In My.Application.OpenForms
                Dim frmWPI As frmWPIPTC = TryCast(Application, frmWPIPTC)
                If frmWPI Is Nothing = False Then
                    .Key(Application.Handle.ToString) = InvokeTime.ToString
                    Exit For
                End If
            Next
            ' The key is the handle as decimal text. The value is the time as text, which the
            ' stale check reads back with CDate.
            .Key(Handle.ToString) = InvokeTime.ToString
        End With
        _ProtokollINI.Save(False)
        MyBase.OnLoad(e)
    End Sub

    Protected Overrides Sub OnShown(e As System.EventArgs)
        ' Taskbar progress is set up only on supported platforms from Windows 7 onward. Elsewhere
        ' _tba stays Nothing, which HideProgress checks. The window's application id is its
        ' caption.
        If TaskbarManager.IsPlatformSupported AndAlso RenraRia.Dialog.Routinen.OperatingSystem.WhichOS() >= RenraRia.Dialog.Routinen.OS.Windows7 Then
            _tba = TaskbarManager.Instance
            _tba.SetApplicationIdForSpecificWindow(Me.Handle, Text)
        End If
        MyBase.OnShown(e)
    End Sub

    ''' <summary>
    ''' Acts only when a "Status" section is present. During a copy, any keys in that section click
    ''' OK on the open message box. When no copy is running, LoadCards is invoked. Both actions run
    ''' on the form's thread through Invoke, and oLock keeps two of these events from overlapping.
    ''' </summary>
    Private Sub _ProtokollINI_AutoLoaded(sender As FileBase, e As INIEventArgs) Handles _ProtokollINI.AutoLoaded
        SyncLock oLock
            If (_ProtokollINI.SectionExists("Status") = False) Then Exit Sub
            Dim Keys = _ProtokollINI.Item("Status", True).KeyNames

            If _Run Then
                ' If no message box is open, nothing is clicked, but the section is still deleted
                ' below.
                If _MessageBox Is Nothing Then
                ElseIf Keys.Length > 0 Then
                    Me.Invoke(New Action(AddressOf _MessageBox.cmdOk.PerformClick))
                End If
            Else
                Me.Invoke(New Action(AddressOf LoadCards))
            End If

            ' Removing and saving the section means the same request is acted on only once.
            _ProtokollINI.SectionDelete("Status")
            _ProtokollINI.Save(False)
        End SyncLock
    End Sub

    ' //////////////////////////////////////////////////////////////////////
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' Settings are saved before the selection is checked, so they persist even when no card is
        ' chosen. While StartDownload runs the file controls are disabled, and they are re-enabled
        ' only if it returns False.
        Me.Save()
        If Me.lstDrives.SelectedIndices.Count = 0 Then
            MessageBox.Message.Show(Me, _Resources(ResourceIndex.NoSelection), "", eIcon.Information, eButton.Ok, eButton.None, "")
        Else
            Me.EnableFileControls(False)
            If StartDownload() Then
                Me.DialogResult = DialogResult.OK
                Me.Close()
            Else
                Me.EnableFileControls(True)
            End If
        End If
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        ' During a copy, Cancel only raises _bAbort, which DoEvents turns into a confirmation
        ' question. Otherwise the settings are saved and the dialog closes with Cancel.
        If _Run Then
            _bAbort = True
        Else
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Save()
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Writes the dialog choices into _Section and the protocol, then saves _WinInit and _INI. Each
    ''' error from a failed _INI save is logged and the error list is cleared. An exception from the
    ''' save is logged instead of raised.
    ''' </summary>
    Public Sub Save()
        AppFunctions.ProtokollAppendText(String.Concat(System.DateTime.Now.ToString, vbCrLf))
        ' //////////////////////////////////////////////////////////////////////
        Select Case Me.cmbIndex.SelectedIndex
            Case 0
                _Section.Key("IndexNumber") = Me.numIndex.Value.ToString
                AppFunctions.ProtokollAppendText(String.Concat(vbTab, numIndex.Value.ToString))
            ' The number is stored under "Year/" plus the selected year, for example "Year/2023".
            ' Mode 2 stores no number.
            Case 1
                If Me.cmbYear.SelectedIndex > -1 Then
                    _Section.Key(String.Concat(KEY_DESTYEARKEYPRE, Me.cmbYear.Items.Item(Me.cmbYear.SelectedIndex).ToString)) = Me.numIndex.Value.ToString
                    AppFunctions.ProtokollAppendText(String.Concat(vbTab, cmbYear.Items.Item(cmbYear.SelectedIndex).ToString, " : ", numIndex.Value.ToString))
                Else
                    ' A typed year is used only if it is numeric: "2023 " becomes "Year/2023",
                    ' while "abc" stores nothing. The loop runs at most once and serves as a block
                    ' that Exit Do can leave.
                    Do Until String.IsNullOrEmpty(Me.cmbYear.Text)
                        If IsNumeric(Me.cmbYear.Text) = False Then Exit Do
                        _Section.Key(String.Concat(KEY_DESTYEARKEYPRE, Me.cmbYear.Text.Trim)) = Me.numIndex.Value.ToString
                        AppFunctions.ProtokollAppendText(String.Concat(vbTab, cmbYear.Text.Trim, " : ", numIndex.Value.ToString))
                        Exit Do
                    Loop
                End If
            Case 2
        End Select
        ' CInt(True) is -1 in Visual Basic, so these keys hold "-1" or "0".
        _Section.Key("CopyBackupEnabled") = CInt(Me.chkBackup.Checked).ToString
        _Section.Key("CopyCacheAndWait") = CInt(Me.chkCacheAndWait.Checked).ToString
        _Section.Key("CopyDoEjectAlways") = Me.chkDoEject.Checked
        _Section.Key("CopyBatchLabelEnabled") = CInt(Me.chkBatch.Checked).ToString
        _Section.Key("CopyBatchLabelList") = Me.cmbBatch.Text
        _Section.Key("CopyIPTCCharsetActive") = Me.cmbIPTCCharset.Text
        _Section.Key("CopyRepairEnabled") = CInt(Me.chkRepair.Checked).ToString
        _Section.Key("CopyMediaThumbEnabled") = CInt(Me.chkThumbnailCreate.Checked).ToString
        _Section.Key("CopyOnlyOwnPath") = Me.radOwnPath.Checked
        _Section.Key("CopyPriorCopy") = Me.radPriorCopy.Checked
        _Section.Key("CopyPicSort") = Me.radSort.Checked
        _Section.Key("CopyRenameList") = Me.cmbRenameList.Text
        _Section.Key("CopyThumbAutoShow") = Me.chkThumbShow.Checked
        _Section.Key("CopyArchivSet") = Me.chkSetFileAttribute.Checked
        _Section.Key("CopyArchivOnly") = Me.chkCopyOnlyArchiv.Checked
        _Section.Key("CopyReadOnlyToo") = Me.chkDelAlsoReadOnly.Checked
        _Section.Key("CopyXMPToIPTC") = Me.chkXMPImport.Checked
        _WinInit.Save()
        Try
            If _INI.Save(False) = False Then
                For Each Err As ErrorSingle In _INI.Error.Errors
                    AppFunctions.ProtokollAppendText(String.Concat(vbTab, CStr(Err.Number), ", ", Err.Description, ", ", Err.Creator, " (", Err.Cause.ToString, ")"))
                Next
                _INI.Error.Clear()
            End If
        Catch ex As System.Exception
            AppFunctions.ProtokollAppendText(String.Concat(vbTab, ex.Message))
        End Try
        ' //////////////////////////////////////////////////////////////////////
    End Sub

    ''' <summary>
    ''' Pumps pending window messages so the form and Cancel stay responsive during the copy. If an
    ''' abort was requested, it asks for confirmation and returns True only on Yes. No and Cancel
    ''' clear _bAbort, so work continues and the question is not repeated until the next abort
    ''' request. CheckContinue negates the result.
    ''' </summary>
    Private Function DoEvents() As Boolean
        Application.DoEvents()
        If _bAbort = False Then Return False
        Select Case MessageBox.Message.Show(Me, _Resources(ResourceIndex.DeleteFile), _Resources(ResourceIndex.DeleteQuery), eIcon.Question, eButton.YesNoCancel, eButton.None, "")
            Case eButton.Yes : Return True
            Case eButton.No : _bAbort = False
            Case eButton.Cancel : _bAbort = False
        End Select
        Return False
    End Function

    ''' <summary>
    ''' While a copy is running, closing is refused and turned into an abort request, the same as
    ''' the Cancel button.
    ''' </summary>
    Private Sub cpImport_Close(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        RemoveHandler RenraRia.MessageBox.Message.MessageShow, AddressOf MessageShow
        _DelegateStatus = Nothing
        If _Run Then
            _bAbort = True
            e.Cancel = True
        End If
    End Sub


End Class
