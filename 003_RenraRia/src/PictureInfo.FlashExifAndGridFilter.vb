Imports System.ComponentModel
Imports System.Windows.Forms.VisualStyles

Partial Public Class PictureInfo
    Inherits UserControl

    ''' <summary>
    ''' Placed in Cells(0).Tag of a header row; Open decides whether the value rows below it are
    ''' shown when the filter box closes.
    ''' </summary>
    Public Class HeaderItems
        Public Name As String
        Public ForeColor As Color
        Public BackColor As Color
        Public Open As Boolean = True
    End Class

    ''' <summary>
    ''' Placed in Cells(0).Tag of a value row; a row counts as visible only when Visible is True and
    ''' its header is open.
    ''' </summary>
    Public Class ValueItems
        Public Name As String
        Public Value As String
        Public Variable As String
        Public Visible As Boolean = False
    End Class

    ''' <summary>
    ''' For each matched item the menu is closed, staDPI gets the focus and the chosen value is
    ''' written into labDPI.
    ''' </summary>
    Private Sub StaDPIContextMenu_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles _staDPIContextMenu.ItemClicked
        Dim Sender2 As String = e.ClickedItem.Name
        Select Case Sender2
            Case "PictureInfo_staDPIContextMenu_labDPI2300"
                CType(e.ClickedItem.GetCurrentParent, ContextMenuStrip).Close()
                staDPI.Focus()
                labDPI.Text = "200"
                ' The dirty flag and the bold font are set only on the first change, so later
                ' choices do not create a new Font each time.
                If Not _DPIDirty Then
                    _DPIDirty = True
                    staDPI.Font = New Font(staDPI.Font, FontStyle.Bold)
                End If
            Case "PictureInfo_staDPIContextMenu_labDPI300"
                CType(e.ClickedItem.GetCurrentParent, ContextMenuStrip).Close()
                staDPI.Focus()
                labDPI.Text = "300"
                If Not _DPIDirty Then
                    _DPIDirty = True
                    staDPI.Font = New Font(staDPI.Font, FontStyle.Bold)
                End If
            Case "PictureInfo_staDPIContextMenu_labDPI600"
                CType(e.ClickedItem.GetCurrentParent, ContextMenuStrip).Close()
                staDPI.Focus()
                labDPI.Text = "600"
                If Not _DPIDirty Then
                    _DPIDirty = True
                    staDPI.Font = New Font(staDPI.Font, FontStyle.Bold)
                End If

        End Select
    End Sub

    ''' <summary>
    ''' Moves the focus to the control the menu opened on, before the menu is shown.
    ''' </summary>
    Private Sub StaDPIContextMenu_Opening(sender As Object, e As CancelEventArgs) Handles _staDPIContextMenu.Opening
        With CType(sender, ContextMenuStrip)
            .SourceControl.Focus()
        End With
    End Sub

    Private Sub staFlash_Click(sender As Object, e As EventArgs) Handles staFlash.Click
        ShowFlashDialog()
    End Sub

    ''' <summary>
    ''' Does nothing without a picture, without TIFF data, or when the picture is read-only.
    ''' </summary>
    Private Sub ShowFlashDialog()
        If _Picture Is Nothing Then Return
        If _Tiff Is Nothing Then Return
        If _Picture.IsReadOnly() Then Return
        Dim DF As New dlgFlash(_Tiff)
        Using DF
            Select Case DF.ShowDialog(Me)
                Case DialogResult.OK
                    ' After OK, the Flash tag is read again from the Exif IFD; when that IFD is
                    ' missing the method returns without marking anything dirty.
                    Dim UID As RenraRia.Picture.IFD = _Tiff.GetIFDByDef(RenraRia.Picture.IFDPos.ExifIFD)
                    If UID Is Nothing Then Return
                    Dim Tag As RenraRia.Picture.IFDTag = UID.Tag(RenraRia.Picture.ExifTag.Flash)
                    If Tag IsNot Nothing Then
                        ' The stored numeric value is shown as text through Flash; when the tag is
                        ' missing the field is cleared.
                        staFlash.Text = Flash(CInt(Tag.Value))
                    Else
                        staFlash.Text = ""
                    End If
                    ' The label turns bold once, on the first change; Dirty is set after every OK.
                    If Not _FlashDirty Then
                        staFlash.Font = New Font(staFlash.Font, FontStyle.Bold)
                        _FlashDirty = True
                    End If
                    Dirty = True
                Case DialogResult.Cancel, DialogResult.Abort
                    Return
            End Select
        End Using
    End Sub

    ''' <summary>
    ''' Enter opens the flash dialog; SuppressKeyPress and Handled keep the key from being processed
    ''' any further.
    ''' </summary>
    Private Sub _staFlash_KeyDown(sender As Object, e As KeyEventArgs)
        Dim keya As Keys = e.KeyData
        Select Case keya
            Case Keys.Enter
                ShowFlashDialog()
                e.SuppressKeyPress = True
                e.Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' Acts only for a writable picture while staExif has no background image.
    ''' </summary>
    Private Sub staExif_Click(sender As Object, e As EventArgs) Handles staExif.Click
        If _Picture Is Nothing Then Return
        If _Picture.IsReadOnly() Then Return
        If staExif.BackgroundImage IsNot Nothing Then Return
        Dim Tiff2 As RenraRia.Picture.Tiff
        Select Case _Picture.ImageType
            Case RenraRia.Picture.Type.JPEG, RenraRia.Picture.Type.MPO, RenraRia.Picture.Type.JPS, RenraRia.Picture.Type.SSI
                Dim Jpeg As RenraRia.Picture.JPEG = CType(_Picture.SourceClass(), RenraRia.Picture.JPEG)
                Jpeg.ExifCreate()
                ' Assigning Picture to itself runs the property again, so the display reloads with
                ' the new Exif block.
                Picture = _Picture
                Dirty = True
            Case RenraRia.Picture.Type.TIFF
                Tiff2 = CType(_Picture.SourceClass(), RenraRia.Picture.Tiff)
                Select Case Tiff2.TiffType()
                    ' Document scan TIFFs get an information message and no Exif block.
                    Case RenraRia.Picture.Tiff.Type.DocumentScan
                        RenraRia.MessageBox.Message.Show(_Resources(3), "", RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                        Return
                End Select
                Tiff2.ExifCreate()
                Picture = _Picture
                Dirty = True
            Case RenraRia.Picture.Type.PNG, RenraRia.Picture.Type.PNS
                Dim Png As RenraRia.Picture.PNG = CType(_Picture.SourceClass(), RenraRia.Picture.PNG)
                Png.ExifCreate()
                Picture = _Picture
                Dirty = True
            Case RenraRia.Picture.Type.WEBP
                Dim WebP As RenraRia.Picture.WebP = CType(_Picture.SourceClass(), RenraRia.Picture.WebP)
                ' WebP gets its Exif from a new TIFF container: the container creates the Exif
                ' block and WebP imports it.
                Tiff2 = New RenraRia.Picture.Tiff("PictureInfo_decode", &H2A, "LimFlogErrMsg")
                Tiff2.ExifCreate()
                WebP.ExifImport(Tiff2)
                Picture = _Picture
                Dirty = True
            Case RenraRia.Picture.Type.JPEGXR
                Dim JxrFile As RenraRia.Picture.JPEGXR = CType(_Picture.SourceClass(), RenraRia.Picture.JPEGXR)
                JxrFile.ExifCreate()
                Picture = _Picture
                Dirty = True
            ' Any other image type only gets an information message and is left unchanged.
            Case Else
                Dim Titel1 As String = _Resources(4)
                Dim Titel2 As String = ""
                RenraRia.MessageBox.Message.Show(Titel1, Titel2, RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
        End Select
    End Sub

    ''' <summary>
    ''' Reacts only to changes caused by a click, and only when a thumbnail and a picture are
    ''' present.
    ''' </summary>
    Private Sub BtnAFShow_CheckedChanged(sender As Object, e As ColorButton.CheckedEventArgs) Handles btnAFShow.CheckedChanged
        If pbThumbnail.Image Is Nothing Then Return
        If _Picture Is Nothing Then Return
        ' CheckedValue is always True, so the first Case matches a checked button.
        Dim CheckedValue As Boolean = True
        Select Case e.CauseFrom
            Case ColorButton.CheckedEventArgs.Cause.Click
                Select Case btnAFShow.Checked
                    Case CheckedValue
                        ' The AF information is drawn onto the thumbnail that is shown at the
                        ' moment.
                        pbThumbnail.Image = DrawAFInfoOnExif(CType(pbThumbnail.Image, Bitmap))
                    Case False
                        'Reset Thumbnail
                        Dim ThumbImage As Bitmap = Nothing
                        ' The thumbnail is rebuilt in order of preference: the stored thumbnail,
                        ' then one generated at the picture box size, then the whole file, and
                        ' then it is resized to 160x160; if every source fails, the box is
                        ' emptied.
                        ThumbImage = _Picture.Thumbnail
                        If ThumbImage Is Nothing Then ThumbImage = _Picture.GetThumbnail(pbThumbnail.Size)
                        If ThumbImage Is Nothing Then
                            Try
                                ThumbImage = New Bitmap(_Picture.FileName)
                            Catch ex As Exception
                            End Try
                        End If
                        If ThumbImage IsNot Nothing Then ThumbImage = RenraRia.Picture.Picture.FastResize(ThumbImage, New Size(160, 160))
                        If ThumbImage Is Nothing Then
                            pbThumbnail.Image = Nothing
                            Return
                        End If
                        pbThumbnail.Image = ThumbImage
                End Select
        End Select
    End Sub

    Partial Private Class GridFilter : Implements System.IDisposable

#Region "  Public part "
        ''' <summary>
        ''' _Grid is declared WithEvents, so the KeyDown and Resize handlers attach as soon as it is
        ''' assigned here.
        ''' </summary>
        Public Sub New(ByVal Grid As DataGridView)
            _Grid = Grid
        End Sub

        ''' <summary>Is the filter textbox visible</summary>
        Public ReadOnly Property Active As Boolean
            Get
                Return _FilterTextBoxVisible
            End Get
        End Property
#End Region

#Region "  Filtertextbox construction "

        Protected _FilterTextBoxVisible As Boolean = False
        Protected WithEvents _FilterTextBox As TextBox
        Private WithEvents _FilterDelButton As Button
        Private _ColumnHeadersVisible As Boolean
        Private _ColumnHeadersHeight As Integer
        Private _HeaderSizing As DataGridViewColumnHeadersHeightSizeMode
        Private WithEvents _Panel As Panel
        Private Const _cPanelHeight As Integer = 21
        Private WithEvents _VerticalSrollBar As VScrollBar
        Friend _Filtertext As String

        ''' <summary>
        ''' Each call flips between creating and removing the filter panel; the header layout saved
        ''' on opening is restored on closing.
        ''' </summary>
        Public Sub ToggleFilterTextBox()
            If _FilterTextBoxVisible Then
                'Kill _FilterTextBox
                _FilterTextBoxVisible = False
                ' Setting the WithEvents scroll bar field to Nothing also detaches its
                ' VisibleChanged handler.
                _VerticalSrollBar = Nothing
                If _Panel IsNot Nothing Then
                    If _FilterDelButton IsNot Nothing Then
                        _Panel.Controls.Remove(_FilterDelButton)
                        _FilterDelButton.Dispose()
                    End If
                    If _FilterTextBox IsNot Nothing Then
                        _Panel.Controls.Remove(_FilterTextBox)
                        _FilterTextBox.Dispose()
                    End If
                    _Grid.Controls.Remove(_Panel)
                    _Panel.Dispose()
                End If
                _FilterTextBox = Nothing
                _Panel = Nothing
                _FilterDelButton = Nothing

                ' Restore the state of the rows which are filtered out by visibilty Value
                Dim cur As DataGridViewCell
                Dim row As DataGridViewRow
                ' open carries the Open state of the latest header row down to the value rows
                ' below it.
                Dim open As Boolean = True
                Dim ex As Exception
                Try
                    _Grid.SuspendLayout()
                    _Grid.ColumnHeadersVisible = _ColumnHeadersVisible
                    _Grid.ColumnHeadersHeight = _ColumnHeadersHeight
                    _Grid.ColumnHeadersHeightSizeMode = _HeaderSizing
                    cur = _Grid.CurrentCell
                    ' For example, rows under a header with Open False are all hidden, and under
                    ' an open header a row whose ValueItems.Visible is False stays hidden.
                    For Item = 0 To _Grid.RowCount - 1
                        row = _Grid.Rows(Item)
                        If TypeOf row.Cells(0).Tag Is HeaderItems Then
                            open = CType(row.Cells(0).Tag, HeaderItems).Open
                        Else
                            ' A Tag that is not ValueItems, including Nothing, throws here; such a
                            ' row then follows only its header's state.
                            Try
                                With CType(row.Cells(0).Tag, ValueItems)
                                    'Hide rows that are filtered out by visibilty value
                                    row.Visible = open And .Visible
                                End With
                            Catch
                                row.Visible = open
                            End Try
                        End If
                    Next Item
                    ' Setting the old current cell can throw when that cell is now hidden; the
                    ' error is ignored and the current cell is left as the grid sets it.
                    Try
                        _Grid.CurrentCell = cur
                    Catch ex
                    End Try
                    ' Puts back the form's cancel button that was removed when the filter box
                    ' opened.
                    If _FormChangeCancel Then
                        _FormChangeCancel = False
                        _Grid.FindForm.CancelButton = _CancelControl
                    End If
                Finally
                    _Grid.ResumeLayout()
                End Try
            Else
                'Create _FilterTextBox
                _ColumnHeadersHeight = _Grid.ColumnHeadersHeight
                _ColumnHeadersVisible = _Grid.ColumnHeadersVisible
                _HeaderSizing = _Grid.ColumnHeadersHeightSizeMode
                ' The headers are fixed at 23 pixels and made visible, so the 21 pixel panel
                ' placed at (1,1) covers them.
                _Grid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
                _Grid.ColumnHeadersHeight = 23
                _Grid.ColumnHeadersVisible = True
                _Panel = New Panel
                _FilterTextBox = New TextBox
                _FilterDelButton = New Button
                With _Panel
                    .Location = New Point(1, 1)
                    ' The panel width follows DisplayRectangle and is updated again on resize and
                    ' when the scroll bar changes.
                    .Size = New Size(_Grid.DisplayRectangle.Width - 2, _cPanelHeight)
                    .BorderStyle = BorderStyle.None
                    .Controls.Add(_FilterTextBox)
                    .Controls.Add(_FilterDelButton)
                    .BackColor = _FilterTextBox.BackColor
                End With
                _Grid.Controls.Add(_Panel)
                With _FilterTextBox
                    .BorderStyle = BorderStyle.None
                    Dim Height = TextRenderer.MeasureText("!", .Font).Height
                    ' The text box is centred vertically: with a text height of 15 the top is (21
                    ' - 15) >> 1 = 3.
                    .Location = New Point(3 - _Panel.DisplayRectangle.X, (_Panel.DisplayRectangle.Height - Height) >> 1)
                    ' The width leaves a 3 pixel left margin and room on the right for the delete
                    ' button, which is placed 3 pixels after the box.
                    .Width = _Panel.Width - 3 - Height - 3 - 4 - 3
                    .Show()
                    _Panel.Show()
                    .Select()
                    ' _SendKeys is set just before a keystroke is queued into the text box that
                    ' has just received the focus.
                    _SendKeys = True
                    SendKeys.Send("?")
                End With
                With _FilterDelButton
                    .Size = New Size(17, 17)
                    .Location = New Point(_FilterTextBox.Left + _FilterTextBox.Width + 3, (_Panel.DisplayRectangle.Height - .Height) >> 1)
                    _FilterDelButtonState = PushButtonState.Normal
                    .Show()
                    .Invalidate()
                End With
                ' FilterCancel form button cancel
                Dim frm As Form = _Grid.FindForm
                If frm.CancelButton IsNot Nothing Then
                    _FormChangeCancel = True
                    _CancelControl = frm.CancelButton
                    frm.CancelButton = Nothing
                End If
                _FormChangeCancel = True
                frm = Nothing

                ' Handle visibilty of vertical scrollbar
                For Each c As Control In _Grid.Controls
                    If TypeOf c Is VScrollBar Then
                        _VerticalSrollBar = CType(c, VScrollBar)
                        Exit For
                    End If
                Next
                _FilterTextBoxVisible = True
            End If
        End Sub

        ''' <summary>
        ''' DisplayRectangle changes width when the scroll bar appears or disappears, so the panel
        ''' is resized to match.
        ''' </summary>
        Private Sub _Panel_VScrollbar_VisibleChanged(sender As Object, e As EventArgs) Handles _VerticalSrollBar.VisibleChanged
            If _Panel IsNot Nothing Then
                _Panel.Width = _Grid.DisplayRectangle().Width - 2
                _Panel.Invalidate()
            End If
        End Sub

        ''' <summary>
        ''' F3, Ctrl+F and Ctrl+F3 each open or close the filter box.
        ''' </summary>
        Private Sub _Grid_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _Grid.KeyDown
            Select Case e.KeyData
                Case Keys.F3, Keys.Control Or Keys.F, Keys.Control Or Keys.F3
                    ' Toggle _FilterTextBox
                    ToggleFilterTextBox()
            End Select
        End Sub

        ''' <summary>
        ''' Keeps the panel as wide as the grid's display area.
        ''' </summary>
        Private Sub _Grid_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Grid.Resize
            If _Panel IsNot Nothing Then
                _Panel.Width = _Grid.DisplayRectangle().Width - 2
                _Panel.Invalidate()
            End If
        End Sub

#End Region

        Private WithEvents _Grid As DataGridView
        Private _FormChangeCancel As Boolean = False
        Private _CancelControl As IButtonControl = Nothing
        Private _SendKeys As Boolean = False

        ''' <summary>
        ''' Applies the current text again only when the box is open and the text is not empty;
        ''' otherwise it does nothing.
        ''' </summary>
        Public Sub Filter()
            If _FilterTextBoxVisible Then
                If String.IsNullOrEmpty(_Filtertext) Then
                Else
                    Filter(_Filtertext)
                End If
            Else
                Return
            End If
        End Sub

#Region " FilterDelButton Events handling "

        ''' <summary>
        ''' The drawing state of the delete button and the text box; opening the filter box sets the
        ''' button state to Normal.
        ''' </summary>
        Private _FilterDelButtonState As PushButtonState
        Private _TextboxState As TextBoxState = TextBoxState.Normal
#End Region

        Private _FilterIntern As Boolean = False

        Private _IsDisposed As Boolean

    End Class 'GridFilter

End Class 'PictureInfo
