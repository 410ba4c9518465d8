Option Strict On
Option Explicit On
Imports System.IO
Imports System.Net
Imports System.Threading
Imports RenraRia.Localization
Imports RenraRia.MessageBox
Imports RenraRia.FTPRoutinen

Partial Public Class FTPControl
    Inherits System.Windows.Forms.UserControl
    Implements ILocalizationResource, RenraRia.DragAndDrop.DragAndDropInterface, RenraRia.Initialization.Initable

#Region "Variables Declaration"

    'ToolTip für das VelmeLix Steuerelement

#End Region

#Region "Initable - Interface"
    ''' <summary>
    ''' Returns the runtime type of the instance, so a subclass reports its own type rather than
    ''' FTPControl.
    ''' </summary>
    Public ReadOnly Property SourceType() As System.Type Implements RenraRia.Initialization.Initable.SourceType
        Get
            Return Me.GetType
        End Get
    End Property
    Public Property DoInit() As Boolean Implements RenraRia.Initialization.Initable.DoInit
        Get
            Return _DoInit
        End Get
        Set(ByVal value As Boolean)
            _DoInit = value
        End Set
    End Property
#End Region

#Region "Convert"
    ''' <summary>
    ''' Turns each character into four uppercase hex digits of its Asc code, for example "A" (65)
    ''' becomes "0041". AbortWorkUnchanged uses it for the user and password values it stores in the
    ''' INI section.
    ''' </summary>
    Public Shared Function String2Hex(ByVal Text As String) As String
        Dim hex = New System.Text.StringBuilder(Text.Length)
        For Each c As Char In Text
            hex.Append(Asc(c).ToString("X4"))
        Next
        Return hex.ToString()
    End Function
    ''' <summary>
    ''' Reads the input two hex digits at a time and appends Chr of each value, for example "41"
    ''' becomes "A". An odd length throws on the last Substring, and Nothing throws at Length.
    ''' tsbAbortWorksNow_Click uses it on the stored user and password values.
    ''' </summary>
    Public Shared Function Hex2String(ByVal HexText As String) As String
        Dim txt = New System.Text.StringBuilder(HexText.Length >> 1)
        For i As Integer = 0 To HexText.Length - 1 Step 2
            txt.Append(Chr(Integer.Parse(HexText.Substring(i, 2), System.Globalization.NumberStyles.AllowHexSpecifier)))
        Next
        Return txt.ToString()
    End Function
#End Region

#Region "Wiederaufnahme unterbrochener Downloads"

    ''' <summary>
    ''' Runs only when the user commits a choice. With no selection (-1), the resume and delete
    ''' buttons are disabled and a generic tooltip is shown. Otherwise both buttons are enabled and
    ''' the tooltip names the chosen entry.
    ''' </summary>
    Private Sub tscAbortWorks_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles tscAbortWorks.SelectionChangeCommitted

        Dim iComboBoxIndex As Integer = tscAbortWorks.SelectedIndex
        If iComboBoxIndex = -1 Then
            tsbAbortWorksNow.Enabled = False
            tsbAbortWorksDelete.Enabled = False
            tscAbortWorks.AutoToolTip = False
            tscAbortWorks.ToolTipText = _Resources(48)
            tscAbortWorks.AutoToolTip = True
        Else
            tsbAbortWorksNow.Enabled = True
            tsbAbortWorksDelete.Enabled = True
            tscAbortWorks.AutoToolTip = False
            tscAbortWorks.ToolTipText = _Resources(49) & ": " & CStr(tscAbortWorks.SelectedItem)
            tscAbortWorks.AutoToolTip = True
        End If

    End Sub
    ''' <summary>
    ''' The two action buttons follow the list's visibility, so hiding the empty list in
    ''' AbortWorksLoadOnClickStop also hides them.
    ''' </summary>
    Private Sub tscAbortWorks_VisibleChanged(sender As Object, e As System.EventArgs) Handles tscAbortWorks.VisibleChanged

        'Die Sichtbarkeit an die Schaltflächen weiterreichen

        tsbAbortWorksNow.Visible = CType(sender, ToolStripWPComboBox).Visible
        tsbAbortWorksDelete.Visible = CType(sender, ToolStripWPComboBox).Visible

    End Sub
    'Die ausgewählte Datei aus der Liste löschen
    Private Sub tsbAbortWorksDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbAbortWorksDelete.Click

        ' Removes the selected entry's INI section, saves it, then drops it from the list. The
        ' temporary file named in that section is left on disk.
        With tscAbortWorks

            Dim i As Integer = .SelectedIndex
            If i = -1 Then Exit Sub

            _INIWork.SectionDelete(CStr(.Items(i)))
            _INIWork.Save(False)

            .Items.RemoveAt(i)
            ' Keeps the same index when possible, so the following entry becomes selected. After
            ' removing the last entry the previous one is selected, and an empty list gets -1,
            ' which clears the selection.
            If i < .Items.Count Then
                .SelectedIndex = i
            Else
                'Letztes Element in der Liste
                .SelectedIndex = .Items.Count - 1
            End If

        End With

    End Sub
    'Fahre mit Downloads fort
    Private Sub tsbAbortWorksNow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbAbortWorksNow.Click

        ' Rebuilds an FtpState from the INI section that AbortWorkUnchanged wrote, queues it as a
        ' download, and removes the entry from the list and the INI file before the download is
        ' started.
        With tscAbortWorks
            Dim iIndex As Integer = .SelectedIndex
            If Not iIndex = -1 Then
                If _INIWork.SectionExists(CStr(.Items(iIndex))) Then

                    Dim idxSection As INI.Section = _INIWork.Item(CStr(.Items(iIndex)), True)

                    Dim ftpState As RenraRia.FTP.FtpState = New RenraRia.FTP.FtpState
                    ftpState.FileName = idxSection.Name

                    ' The URI, method, SSL flag, hex-coded credentials, temporary file and size
                    ' are all read back from the keys that AbortWorkUnchanged writes.
                    ftpState.Request = CType(WebRequest.Create(New Uri(idxSection.KeyExt(_Resources(9), _Resources(11)))), FtpWebRequest)

                    ftpState.Request.Method = idxSection.KeyExt(_Resources(11), _Resources(28))
                    ftpState.Request.KeepAlive = True
                    ftpState.Request.EnableSsl = idxSection.KeyExt(_Resources(27), False)

                    ftpState.Password = Hex2String(idxSection.KeyExt(_Resources(8), _Resources(0)))
                    ' Marks the state as a resumed transfer. The temporary file below holds what
                    ' was already received.
                    ftpState.WasInterrupted = True

                    ftpState.User = Hex2String(idxSection.KeyExt(_Resources(10), _Resources(0)))
                    ftpState.Request.Credentials = New NetworkCredential(_FTP.FastCrypting(ftpState.User), _FTP.FastCrypting(ftpState.Password))
                    ftpState.TemporaryFile = idxSection.KeyExt(_Resources(6), _Resources(0))
                    ftpState.FileSize = CType(idxSection.KeyExt(_Resources(7), _Resources(14)), Int64)

                    Dim itmFile As ListViewItem = New ListViewItem
                    itmFile.Name = ftpState.FileName
                    itmFile.Text = ftpState.FileName
                    ' A resumed download must not delete its partial file when it fails, or the
                    ' data received so far would be lost.
                    ftpState.DeleteFileByFailure = False
                    itmFile.SubItems.Add(_Resources(17))
                    itmFile.SubItems.Add(ftpState.Request.RequestUri.OriginalString)

                    'Zunächst leere Pb anzeigen, bei der Transaktion wird Value zugewiesen!
                    Dim Pb As System.Windows.Forms.ProgressBar = New System.Windows.Forms.ProgressBar With {.Visible = False, .Size = Size.Empty}
                    Dim Progress As Label = New Label With {.Visible = False, .Size = Size.Empty}

                    itmFile.Tag = ftpState
                    ' Formats the size with no group separators and at least one digit, for
                    ' example 0 gives "0" and 1234567 gives "1234567".
                    itmFile.SubItems.Add(ftpState.FileSize.ToString("############0"))
                    itmFile.SubItems.Add(String.Empty)
                    itmFile.SubItems.Add(_Resources(18))
                    lvTransAction.Items.Add(itmFile)
                    lvTransAction.Controls.Add(Pb)
                    lvTransAction.Controls.Add(Progress)

                    ftpState.ProgressBar = Pb
                    ftpState.SpeedLabel = Progress
                    ftpState.ListItem = itmFile

                    ToolStripSetEnabled(True)

                    ' Queue first, then switch the buttons to the running state and continue all
                    ' actions. The entry is removed before StartDownload begins the transfer.
                    _FTP.FilesDownLoad(ftpState)

                    TransferAll_ActionRunning()
                    _FTP.AllActionsContinue()
                    AbortWorksLoadOnClickStop(CStr(.Items(iIndex)))

                    _FTP.StartDownload()

                End If
            End If

        End With

    End Sub

    ''' <summary>
    ''' Deletes the entry's INI section and list item. The list is hidden when it becomes empty,
    ''' which also hides its buttons through VisibleChanged.
    ''' </summary>
    Private Sub AbortWorksLoadOnClickStop(ByVal strEntry As String)

        _INIWork.SectionDelete(strEntry)
        _INIWork.Save(False)
        With tscAbortWorks
            Try
                .BeginUpdate()
                RenraRia.Dialog.Routinen.ComboBox.DelItem(CType(tscAbortWorks.Control, System.Windows.Forms.ComboBox), strEntry)
            Finally
                .EndUpdate()
            End Try
            If .Items.Count = 0 Then
                .Visible = False
            Else
                .Visible = True
            End If
            ' Repaints the hosting tool strip so the visibility change shows at once.
            .GetCurrentParent.Refresh()
        End With

    End Sub

    ''' <summary>
    ''' Records a transfer in the INI file so it can be resumed later. An existing section for the
    ''' same file name is cleared and rewritten, and a new section is added when none exists.
    ''' </summary>
    Private Sub AbortWorkUnchanged(ByVal ftpWork As RenraRia.FTP.FtpState, Optional ByVal blnInstantSave As Boolean = True)
        Dim ftpState As RenraRia.FTP.FtpState = ftpWork
        If _INIWork.SectionExists(ftpState.FileName) Then
            Dim idxSection As INI.Section = _INIWork.Item(ftpState.FileName, True)
            Dim strFile As String = idxSection.KeyExt(_Resources(6), _Resources(0))
            ' A temporary file from an earlier attempt is deleted only if it differs, compared
            ' without regard to case, from the one this transfer uses. Delete errors are ignored.
            If Not String.IsNullOrEmpty(strFile) Then
                If File.Exists(strFile) Then
                    If StrComp(strFile, ftpWork.TemporaryFile, CompareMethod.Text) <> 0 Then
                        Try
                            File.Delete(strFile)
                        Catch ex As Exception
                        End Try
                    End If
                End If
            End If
            idxSection.Clear()
            idxSection = Nothing
        Else
            _INIWork.SectionAdd(ftpState.FileName, True)
        End If

        Dim sec As INI.Section = _INIWork.Item(ftpState.FileName, True)
        sec.Key(_Resources(9)) = ftpState.Request.RequestUri.OriginalString
        sec.Key(_Resources(11)) = _Resources(28)
        sec.Key(_Resources(11)) = ftpState.Request.Method

        ' User and password are stored as hex text, which Hex2String turns back on resume.
        sec.Key(_Resources(10)) = String2Hex(ftpState.User)
        sec.Key(_Resources(8)) = String2Hex(ftpState.Password)
        ' The SSL flag is taken from the toolbar button's current state, not from the request.
        sec.Key(_Resources(27)) = tsbSSL.Checked

        sec.Key(_Resources(6)) = ftpState.TemporaryFile
        sec.Key(_Resources(7)) = CStr(ftpState.FileSize)
        ftpState.DeleteFileByFailure = False

        'neues Element hinzufügen
        RenraRia.Dialog.Routinen.ComboBox.AddItem(CType(tscAbortWorks.Control, System.Windows.Forms.ComboBox), ftpState.FileName)
        tscAbortWorks.Visible = True

        ' Passing False lets a caller record several transfers and save the file once at the end.
        If Not blnInstantSave Then Exit Sub
        _INIWork.Save(False)
    End Sub

#End Region


#Region "Copy List"

    ''' <summary>
    ''' A node remembered from a right-click (tvFTP_NodeMouseClick) takes precedence over the tree
    ''' selection. It is cleared after copying, so later uses fall back to the selection.
    ''' </summary>
    Private Sub tsmFolderPathCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmFolderPathCopy.Click

        Dim currentNode As TreeNode = _Node

        If currentNode Is Nothing Then
            currentNode = tvFTP.SelectedNode
        End If

        If _FTP Is Nothing Then
            Exit Sub
        End If

        If currentNode Is Nothing Then
            Exit Sub
        End If

        Try
            ' Clipboard errors are shown to the user rather than thrown.
            Clipboard.SetText(currentNode.FullPath)
        Catch ex As Exception
            Message.Show(_Resources(51) & Environment.NewLine & ex.Message, _Resources(50), eIcon.Exclamation, eButton.Ok, eButton.None, "")
        End Try

        _Node = Nothing

    End Sub

    ''' <summary>
    ''' Copies one line per selected file: the current folder's path without trailing slashes,
    ''' followed by the file name taken from the item's Name.
    ''' </summary>
    Private Sub tsmFilePathCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmFilePathCopy.Click

        With lvFTP

            If .SelectedIndices.Count = 0 Then Exit Sub

            Dim aryList As New List(Of String)

            Try

                'Pfad kopieren
                Dim MyItem As ListViewItem
                For Each MyItem In .SelectedItems
                    aryList.Add(MyItem.Name)
                Next

                Dim currentNode As TreeNode = tvFTP.SelectedNode

                ' Leaving here still runs the Finally block below.
                If _FTP Is Nothing OrElse currentNode Is Nothing Then
                    Exit Sub
                End If

                Dim strFolder As String

                ' Trailing "/" and "\" are trimmed so the path ends without a separator before the
                ' file name is appended.
                strFolder = currentNode.FullPath.TrimEnd("/"c, "\"c)
                strFolder &= "."

                Dim i As Integer, t As Integer = aryList.Count - 1
                For i = 0 To t
                    aryList(i) = strFolder & Path.GetFileName(aryList(i))
                Next

                Clipboard.SetText(String.Join(Environment.NewLine, aryList.ToArray))

            Catch ex As Exception
                Message.Show(_Resources(51) & Environment.NewLine & ex.Message, _Resources(50), eIcon.Exclamation, eButton.Ok, eButton.None, "")
            Finally
                aryList.Clear()
            End Try

        End With

    End Sub
    Private Sub tsmFilePathCopyHTTP_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmFilePathCopyHTTP.Click

        With lvFTP

            If .SelectedIndices.Count = 0 Then Exit Sub

            Dim aryList As New List(Of String)

            Try

                'Pfad kopieren
                Dim MyItem As ListViewItem
                For Each MyItem In .SelectedItems
                    aryList.Add(MyItem.Name)
                Next

                Dim currentNode As TreeNode = tvFTP.SelectedNode

                If _FTP Is Nothing OrElse currentNode Is Nothing Then
                    Exit Sub
                End If

                Dim strFolder As String
                strFolder = currentNode.FullPath.TrimEnd("/"c, "\"c)
                strFolder &= "."
                ' A folder path shorter than nine characters throws here, and that error is caught
                ' and shown like a clipboard error.
                strFolder = "HTTPS://" & strFolder.Substring(9)

                Dim i As Integer, t As Integer = aryList.Count - 1
                For i = 0 To t
                    aryList(i) = strFolder & Path.GetFileName(aryList(i))
                Next

                Clipboard.SetText(String.Join(Environment.NewLine, aryList.ToArray))

            Catch ex As Exception
                Message.Show(_Resources(51) & Environment.NewLine & ex.Message, _Resources(50), eIcon.Exclamation, eButton.Ok, eButton.None, "")
            Finally
                aryList.Clear()
            End Try

        End With

    End Sub
#End Region

#Region "Dispose"

    ''' <summary>
    ''' Does nothing once the control is disposed. On an explicit dispose the wheel redirector is
    ''' switched off through its property, so its setter runs.
    ''' </summary>
    Private Sub FTPControlDispose(ByVal blnDisposing As Boolean)
        'FTP löschen
        If Not Me.IsDisposed Then
            If blnDisposing Then

                If Me._AttachMouseWheelRedirector = True Then
                    AttachMouseWheelRedirector = False
                End If

                'Configuration
                Me._INI = Nothing

                ' Speichern, sonst liegen die Bearbeitungsstände für das Jahr im Speicher und werden erst in einem neuen Leben geschrieben
                _INIWork.Save(False)
                ' The INI file is saved before its reference is dropped so that pending resume
                ' entries are written now.
                _INIWork = Nothing

                _FTP = Nothing
            End If
        End If
    End Sub
#End Region

#Region "LocalizationSource Interface"
#End Region

#Region "ToolTip"
    Public Property ToolTip() As ToolTip
        Get
            Return _ToolTip
        End Get
        Set(ByVal value As ToolTip)
            _ToolTip = value
        End Set
    End Property

    ''' <summary>
    ''' Removes the list's tooltip text when the pointer leaves it.
    ''' </summary>
    Private Sub lstPreviewInfos_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstPreviewInfos.MouseLeave
        If _ToolTip Is Nothing Then
            Exit Sub
        End If
        _ToolTip.SetToolTip(DirectCast(sender, Control), Nothing)
        _ToolTip.ShowAlways = False
    End Sub
    Private Sub lstPreviewInfos_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstPreviewInfos.MouseEnter
        If _ToolTip Is Nothing Then
            Exit Sub
        End If
        _ToolTip.Active = True
    End Sub

    ''' <summary>
    ''' Shows the text of the item under the pointer as the tooltip. The Static locals keep the last
    ''' text between calls, so SetToolTip runs only when the hovered text changes.
    ''' </summary>
    Private Sub lstPreviewInfos_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstPreviewInfos.MouseMove
        If _ToolTip Is Nothing Then
            Exit Sub
        End If
        Static strTip As String = Nothing
        Static iIndex As Integer = -1

        With DirectCast(sender, VelmeLix)
            For i As Integer = 0 To .Items.Count - 1
                If .GetItemRectangle(i).Contains(e.Location) Then
                    iIndex = i
                    Dim str As String = .GetItemText(.Items(i))
                    If strTip <> str OrElse iIndex <> i Then
                        strTip = str
                        _ToolTip.SetToolTip(DirectCast(sender, Control), str)
                        _ToolTip.Active = True
                    End If
                    Return
                End If
            Next
            ' Over empty space the tooltip is cleared once and the remembered text is reset.
            If strTip <> Nothing Then
                _ToolTip.SetToolTip(DirectCast(sender, Control), Nothing)
                strTip = Nothing
                iIndex = -1
            End If
        End With

    End Sub
#End Region

#Region "SplitContainerDetail"

    ''' <summary>
    ''' Collapsing panel 2 clears the preview, and expanding it reloads the preview for the current
    ''' selection. Panel 1 is re-expanded at once, so it never stays collapsed.
    ''' </summary>
    Private Sub SplitDetail_CollapseStateChanged(ByVal sender As WPSplitContainer, ByVal eA As WPSplitContainer.WPSplitContainerCollapseEventArgs) Handles SplitDetail.CollapseStateChanged
        Select Case eA.PanelIndex
            Case 2
                If eA.Collapsed Then
                    PreviewInfoErase()
                Else
                    FilePreviewControl()
                End If
            Case 1
                If eA.Collapsed Then
                    sender.Panel1Collapsed = False
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Rearranges the preview table. For Horizontal it uses two columns and one row, with the info
    ''' list at column 1, row 0. Otherwise it uses one column and two rows, with the list at column
    ''' 0, row 1.
    ''' </summary>
    Private Sub SplitDetail_OrientationChanged(ByVal sender As WPSplitContainer, ByVal e As EventArgs) Handles SplitDetail.OrientationChanged
        With tblPreview
            .SuspendLayout()
            Try
                ' The list is removed first so that adding it back and setting its cell position
                ' place it in the new layout.
                .Controls.Remove(lstPreviewInfos)
                Select Case sender.Orientation
                    Case Orientation.Horizontal
                        If .ColumnCount = 1 Then
                            .ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
                            .ColumnCount = 2
                        End If
                        .ColumnStyles(0).SizeType = SizeType.AutoSize
                        If .RowCount = 2 Then
                            .RowCount = 1
                            .RowStyles.RemoveAt(1)
                        End If
                        With .RowStyles(0)
                            .SizeType = SizeType.Percent
                            .Height = 100
                        End With
                        .Controls.Add(lstPreviewInfos)
                        .SetCellPosition(lstPreviewInfos, New TableLayoutPanelCellPosition(1, 0))
                    Case Else
                        If .ColumnCount = 2 Then
                            .ColumnStyles.RemoveAt(1)
                            .ColumnCount = 1
                        End If
                        .ColumnStyles(0).SizeType = SizeType.AutoSize
                        If .RowCount = 1 Then
                            .RowStyles.Add(New RowStyle(SizeType.Percent, 100))
                            .RowCount = 2
                        End If
                        With .RowStyles(0)
                            .SizeType = SizeType.AutoSize
                        End With
                        .Controls.Add(lstPreviewInfos)
                        .SetCellPosition(lstPreviewInfos, New TableLayoutPanelCellPosition(0, 1))
                End Select
            Finally
                ' Resume runs in Finally so layout is re-enabled even if rearranging throws.
                .ResumeLayout(True)
            End Try
        End With
    End Sub
#End Region

    Private Partial Class PreviewInfoLoader

        Implements IDisposable

        ''' <summary>
        ''' Image and Infos are public fields read by PreviewInfoLoad. Each Infos pair is shown as
        ''' its two strings joined with "!".
        ''' </summary>
        Public Image As System.Drawing.Image
        Public Infos As New List(Of Tuple(Of String, String))

        Public Event InfoReady As InfoReadyEventHandler

        Public Event InfoError As InfoErrorEventHandler

        Private _Stream As FTPBufferedReadFileStream
        Private _Thread As Thread
        Private _FileName As String
        Private _Uri As Uri
        Private _Credentials As NetworkCredential
        Private _UseSSL As Boolean
        Private _IsDisposed As Boolean

        Public ReadOnly Property FileName() As String
            Get
                Return _FileName
            End Get
        End Property

        Public ReadOnly Property Uri() As Uri
            Get
                Return _Uri
            End Get
        End Property

        ''' <summary>
        ''' Loading starts on a new thread as soon as the object is created, so a caller can
        ''' register its event handlers only after the work has already begun.
        ''' </summary>
        Public Sub New(ByVal FileUri As Uri, ByVal Credentials As NetworkCredential, ByVal UseSSL As Boolean)
            _Uri = FileUri
            _Credentials = Credentials
            _UseSSL = UseSSL
            _Thread = New Thread(AddressOf LoadInfos)
            _Thread.Start()
        End Sub

    End Class

End Class
