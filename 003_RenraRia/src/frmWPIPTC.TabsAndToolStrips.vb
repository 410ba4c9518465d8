Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Threading
Imports System.Threading.Thread
Imports RenraRia.FileFunctions
Imports RenraRia.File
Imports RenraRia.FileSupport
Imports RenraRia.Identify
Imports RenraRia.Localization
Imports IxteRio.Maths
Imports RenraRia.Maths
Imports RenraRia.NativeWinAPI
Imports RenraRia.Picture
Imports RenraRia.Picture.ImageConvert
Imports RenraRia.Setting
Imports RenraRia.Sort
Imports RenraRia.SpecialForder
Imports RenraRia.StringExtension
Imports RenraRia.TempFiles
Imports RenraRia.Thumbnail
Imports RenraRia.Web
Imports RenraRia.App


Partial Public Class frmWPIPTC
  Inherits Form
  Implements ILocalizationResource

#Region "MainMenu"

#Region "Datei Menu"

  ''' <summary>
  ''' Each time the File menu is clicked, the auto-save item copies its check mark from
  ''' cmdSaveWithOutAsk, which remains the single source of that setting.
  ''' </summary>
  Private Sub DateiToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles DateiToolStripMenuItem.Click
    AutomatischesSpeichernToolStripMenuItem.Checked = cmdSaveWithOutAsk.Checked
  End Sub

  ''' <summary>
  ''' Clicking the menu item just clicks the button, so the toggle logic lives in one place. The
  ''' menu picks up the new state the next time it opens.
  ''' </summary>
  Private Sub AutomatischesSpeichernToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AutomatischesSpeichernToolStripMenuItem.Click
    cmdSaveWithOutAsk.PerformClick()
  End Sub

  Private Sub SpeichernToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SpeichernToolStripMenuItem.Click
    mv_Verbinder.SaveFile("")
  End Sub

  ''' <summary>
  ''' Close runs the form's closing events first, and Dispose then releases its resources.
  ''' </summary>
  Private Sub BeendenToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BeendenToolStripMenuItem.Click
    Me.Close()
    Me.Dispose()
  End Sub

#End Region

#Region "Ansichten Auswahl Menu"

  ''' <summary>
  ''' The new page's toolbar is shown by TabPageSelected, which is keyed by page name; the old
  ''' page's toolbar is hidden in TabControl_Deselected.
  ''' </summary>
  Private Sub TabControl_Selected(ByVal sender As Object, ByVal e As TabControlEventArgs) Handles TabControl.Selected
    Me.TabPageSelected(e.TabPage.Name)
  End Sub

#Region "Hide and Show ToolStrips who are not portrayed"

  ''' <summary>
  ''' Hides the toolbar that belongs to the page being left. Each case acts only when that toolbar
  ''' has no parent, or its parent's name does not contain the tab control's name. The batch and
  ''' search combo boxes also go back to DropDownList, the counterpart of the DropDown style that
  ''' TabPageSelected gives them.
  ''' </summary>
  Private Sub TabControl_Deselected(ByVal sender As Object, ByVal e As TabControlEventArgs) Handles TabControl.Deselected
    Select Case e.TabPage.Name
      Case File_Window.Name
        If ToolIPTC.Parent Is Nothing OrElse
           (ToolIPTC.Parent IsNot Nothing AndAlso InStr(ToolIPTC.Parent.Name, TabControl.Name) = 0) Then
          ' The names here are passed as VisibleItems, so every item except those named is set
          ' invisible.
          ToolStripItemsChangeVisibility(ToolIPTC, Nothing, New String() {Me.Name}, False)
        End If
      Case IPTC_Window.Name
        If ToolStripExifView.Parent Is Nothing OrElse
           (ToolStripExifView.Parent IsNot Nothing AndAlso InStr(ToolStripExifView.Parent.Name, TabControl.Name) = 0) Then
          ToolStripExifView.Visible = False
        End If
      Case Batch_Window.Name
        If ToolStripBatchWork.Parent Is Nothing OrElse
           (ToolStripBatchWork.Parent IsNot Nothing AndAlso InStr(ToolStripBatchWork.Parent.Name, TabControl.Name) = 0) Then
          ToolStripItemsChangeVisibility(ToolStripBatchWork, Nothing, New String() {Me.Name, Me.Name & "Status"}, False)
        End If
        ToolStripListBatchSection.DropDownStyle = ComboBoxStyle.DropDownList
      Case Search_Window.Name
        If ToolStripSearchWork.Parent Is Nothing OrElse
           (ToolStripSearchWork.Parent IsNot Nothing AndAlso InStr(ToolStripSearchWork.Parent.Name, TabControl.Name) = 0) Then
          ToolStripItemsChangeVisibility(ToolStripSearchWork, Nothing, New String() {Me.Name, ""}, False)
        End If
        tscmbSearchSection.DropDownStyle = ComboBoxStyle.DropDownList
      Case XMP_Window.Name
        If ToolStripXMPView.Parent Is Nothing OrElse
           (ToolStripXMPView.Parent IsNot Nothing AndAlso InStr(ToolStripXMPView.Parent.Name, TabControl.Name) = 0) Then
          ' The names here are passed as InvisibleItems, so only the named items are hidden and
          ' the others keep their state.
          ToolStripItemsChangeVisibility(ToolStripXMPView, New String() {Me.Name & ".XMPView", "", "", "", "", "",
                                                                         "", "", "", "", ""}, Nothing, False)
        End If
      Case VCard_Window.Name
        If ToolStripContactView.Parent Is Nothing OrElse
           (ToolStripContactView.Parent IsNot Nothing AndAlso InStr(ToolStripContactView.Parent.Name, TabControl.Name) = 0) Then
          ToolStripItemsChangeVisibility(ToolStripContactView, New String() {Me.Name & ".MVCard", Me.Name & ".Gender",
                                                                             Me.Name & ".Professions & Skills",
                                                                             Me.Name & ".CountMVCard",
                                                                             Me.Name & "MapPosMVCard",
                                                                             Me.Name & "MapDelMVCard"}, Nothing, False)
        End If
      Case ICCProfile_Window.Name
        If ToolStripContactView.Parent Is Nothing OrElse
           (ToolStripContactView.Parent IsNot Nothing AndAlso InStr(ToolStripContactView.Parent.Name, TabControl.Name) = 0) Then
          Me.ToolStripICCProfile.Visible = False
        End If
    End Select
  End Sub

#End Region

  Private Sub TabControl_Selecting(ByVal sender As Object, ByVal e As TabControlCancelEventArgs) _
    Handles TabControl.Selecting
    Select Case e.TabPage.Name
      Case VCard_Window.Name
        LoadVCardControl(Me)
    End Select
    ' When the switch has been cancelled, BeginInvoke queues TabPageSelected for the tab that
    ' stays selected, so it runs after the current tab event has finished.
    If e.Cancel Then BeginInvoke(New MethodInvoker(Sub() TabPageSelected(TabControl.SelectedTab.Name)))
  End Sub

  ''' <summary>
  ''' Makes the chosen page's toolbar and its items visible. Pages without a Case change nothing,
  ''' and neither does the FTP page while bFTP is False.
  ''' </summary>
  Private Sub TabPageSelected(ByVal TabName As String)

    Select Case TabName
      Case File_Window.Name
        ToolStripItemsChangeVisibility(ToolIPTC, Nothing, Nothing, True)
        Me.ToolIPTC.Visible = True
      Case IPTC_Window.Name
        ToolStripItemsChangeVisibility(Me.ToolStripExifView, Nothing, Nothing, True)
        Me.ToolStripExifView.Visible = True
      Case Batch_Window.Name
        ToolStripItemsChangeVisibility(Me.ToolStripBatchWork, Nothing, Nothing, True)
        Me.ToolStripListBatchSection.DropDownStyle = ComboBoxStyle.DropDown
        Me.ToolStripBatchWork.Visible = True
      Case Search_Window.Name
        ToolStripItemsChangeVisibility(Me.ToolStripSearchWork, Nothing, Nothing, True)
        Me.tscmbSearchSection.DropDownStyle = ComboBoxStyle.DropDown
        Me.ToolStripSearchWork.Visible = True
      Case FTP_Window.Name
        If bFTP Then
          ' With a VisibleItems list and state True, every item except the six named ones is made
          ' visible, and the named ones keep their state.
          ToolStripItemsChangeVisibility(Me._FTPControl.ToolStrip, Nothing,
                                         New String() {Me.Name & ".LogInFTP", Me.Name & ".FTPFolder",
                                                       Me.Name & ".FTPSearchView", Me.Name & ".tsbtnSearchView",
                                                       Me.Name & ".bttnBackFtpable", Me.Name & ".bttnNextFtpable"},
                                         True)
          Me._FTPControl.ToolStrip.Visible = True
        End If
      Case XMP_Window.Name
        ToolStripItemsChangeVisibility(Me.ToolStripXMPView, Nothing, Nothing, True)
        Me.ToolStripXMPView.Visible = True
      Case VCard_Window.Name
        ToolStripItemsChangeVisibility(Me.ToolStripContactView, Nothing, Nothing, True)
        Me.ToolStripContactView.Visible = True
      Case ICCProfile_Window.Name
        ToolStripItemsChangeVisibility(Me.ToolStripICCProfile, Nothing, Nothing, True)
        Me.ToolStripICCProfile.Visible = True
    End Select
  End Sub

  ''' <summary>
  ''' Sets Visible to ItemvisibleState on a selection of a toolbar's items, chosen by which lists
  ''' are non-empty (Nothing counts as empty). With neither list, every item changes. With only
  ''' InvisibleItems, just the named items change. With only VisibleItems, every item whose name is
  ''' not matched changes. With both lists, only the InvisibleItems change. Layout is suspended
  ''' during the update and resumed in Finally even if something throws.
  ''' </summary>
  Public Sub ToolStripItemsChangeVisibility(ByVal ToolStrip As ToolStrip, ByVal InvisibleItems() As String,
                                            ByVal VisibleItems() As String, ByVal ItemvisibleState As Boolean)
    If ToolStrip Is Nothing Then Exit Sub
    If InvisibleItems Is Nothing Then InvisibleItems = New String() {}
    If VisibleItems Is Nothing Then VisibleItems = New String() {}
    Try
      ToolStrip.SuspendLayout()
      If VisibleItems.Length = 0 Then
        If InvisibleItems.Length = 0 Then
          For Each MenuItem As ToolStripItem In ToolStrip.Items
            MenuItem.Visible = ItemvisibleState
          Next
        Else
          With ToolStrip
            For iItem As Integer = 0 To InvisibleItems.GetUpperBound(0)
              Try
                ' Looking up a name that has no matching item yields Nothing, and the resulting
                ' exception is swallowed here, so the remaining names are still processed.
                .Items(InvisibleItems(iItem)).Visible = ItemvisibleState
              Catch
              End Try
            Next
          End With
        End If
      ElseIf InvisibleItems.Length = 0 Then
        For Each MenuItem As ToolStripItem In ToolStrip.Items
          With ToolStrip
            ' Filter with Include True and text comparison returns the entries that contain the
            ' item name as a substring, ignoring case. An item is therefore left untouched when
            ' its name appears inside any listed string: an item named "Count" is skipped if the
            ' list holds "frm.CountMVCard".
            If Filter(VisibleItems, MenuItem.Name, True, CompareMethod.Text).Length = 0 Then
              Try
                MenuItem.Visible = ItemvisibleState
              Catch
              End Try
            End If
          End With
        Next
      Else
        With ToolStrip
          For iItem As Integer = 0 To InvisibleItems.GetUpperBound(0)
            Try
              .Items(InvisibleItems(iItem)).Visible = ItemvisibleState
            Catch
            End Try
          Next
        End With
      End If
    Finally
      ToolStrip.ResumeLayout()
    End Try
  End Sub

#End Region

#Region "Ansichten fertig Menu"

#End Region

#End Region

#Region "Convert"

  ''' <summary>
  ''' Converts the selected files to a format and quality chosen in a dialog, and makes this option
  ''' the split button's choice. Nothing happens when no file is selected or the dialog is not
  ''' confirmed with OK. The conversion runs in a progress dialog shown non-modally, so the handler
  ''' returns while the work continues.
  ''' </summary>
  Private Sub tsmConvert_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsmConvert.Click
    tsbConvert.Tag = tsmConvert
    tsbConvert.Image = tsmConvert.Image
    tsbConvert.HideDropDown()
    Dim SelectedFiles As FileInfo() = mv_FileView.SelectedFiles()
    If SelectedFiles.Length = 0 Then Exit Sub
    Dim SaveWork As ParamStandard
    Using Param As New dlgPictureSaveFormat(True, True, True, True, True, PropertyFile,
                                            ExifWriteSupport = ExifCharSet.UTF8)
      ' The last quality used is preset on all four format tabs. After OK it is read back only
      ' from the tab selected when the dialog closed, so a tab without a quality setting leaves it
      ' unchanged.
      Param.numJPEGQuality.Value = _ConvertQuality
      Param.numJXRQuality.Value = _ConvertQuality
      Param.numTIFFQuality.Value = _ConvertQuality
      Param.numWebPQuality.Value = _ConvertQuality
      Select Case Param.ShowDialog(Me)
        Case DialogResult.OK
          Dim SelectedTab As TabPage = Param.tbcParameter.SelectedTab
          If SelectedTab Is Param.tabJPEG Then
            _ConvertQuality = CInt(Param.numJPEGQuality.Value)
          ElseIf SelectedTab Is Param.tabJPEGXR Then
            _ConvertQuality = CInt(Param.numJXRQuality.Value)
          ElseIf SelectedTab Is Param.tabTiff Then
            _ConvertQuality = CInt(Param.numTIFFQuality.Value)
          ElseIf SelectedTab Is Param.tabWebP Then
            _ConvertQuality = CInt(Param.numWebPQuality.Value)
          End If
          ' SaveParameters is read while the dialog still exists, before the Using block disposes
          ' it.
          SaveWork = Param.SaveParameters
        Case Else
          Exit Sub
      End Select
    End Using
    ' SaveDestination has the same bounds as SelectedFiles, so each destination sits at its source
    ' file's index.
    Dim SaveDestination(SelectedFiles.GetUpperBound(0)) As FileInfo : Dim SourceFile As FileInfo
    For iFile As Integer = 0 To SelectedFiles.GetUpperBound(0)
      SourceFile = SelectedFiles(iFile)
      If "" = SourceFile.Extension.ToLower Then
        ' In this branch the source is opened only so that Is3D can decide which extension
        ' SaveWork supplies, and the picture is disposed once the name is built. The other two
        ' branches append the new extension to the full name, which keeps the old extension inside
        ' the new name.
        Using TempImage As New Picture(SelectedFiles(iFile), True, False)
          SaveDestination(iFile) = SourceFile.Clone(SourceFile.FullNameWithOutExtension() & SaveWork.Extension(TempImage.Is3D()))
        End Using
      ElseIf "".Contains(SourceFile.Extension.ToLower) Then
        SaveDestination(iFile) = SourceFile.Clone(SourceFile.FullName & SaveWork.Extension(True))
      Else
        SaveDestination(iFile) = SourceFile.Clone(SourceFile.FullName & SaveWork.Extension)
      End If

    Next
    Dim Prog As dlgProgress, ProgStep As Integer, ProgMax As Integer
    ' ConvertPicture is evaluated first, with ConvertFilesProc as the thread entry point, and its
    ' result becomes the dialog's first argument. ProgStep and ProgMax are passed to both calls.
    Prog =
      New dlgProgress(
        ConvertPicture(New ParameterizedThreadStart(AddressOf ConvertFilesProc), SaveWork, SelectedFiles,
                         SaveDestination, ProgStep, ProgMax),
        _Resources(ResourceIndex.TitleConvertImages), ProgStep, ProgMax, ToolIPTC.Renderer)
    Prog.Show()
  End Sub

#End Region

End Class
