Option Explicit On
Option Infer Off
Option Strict On
Imports System.IO
Imports RenraRia.Picture
Imports RenraRia.Picture.XMP

Partial Class ViewPicture
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds a new name from the file's base name plus suffix, and every character listed by
    ''' Path.GetInvalidFileNameChars is replaced by "-". Which branch forms the result depends on
    ''' whether the original name contains "]" or "."; in the "." branch backslashes are turned into
    ''' forward slashes.
    ''' </summary>
    Private Function GetSuffixedFileName(ByVal fileName As String, ByVal suffix As String) As String
        ' A null name is treated as empty, so the Contains checks below never see Nothing.
        If String.IsNullOrEmpty(fileName) Then fileName = ""
        Dim fi As String = Path.GetFileNameWithoutExtension(fileName) + suffix
        Dim invalidchars As Char() = Path.GetInvalidFileNameChars()
        For count As Integer = 0 To invalidchars.GetUpperBound(0)
            If fi.Contains(invalidchars(count)) Then
                fi = fi.Replace(invalidchars(count), "-"c)
            End If
        Next
        If fileName.Contains("]") Then
            Return Path.GetDirectoryName(fileName) + "]" + fi + Path.GetExtension(fileName)
        ElseIf fileName.Contains(".") Then
            Return (Path.GetDirectoryName(fileName) + "." + fi + Path.GetExtension(fileName)).Replace("\"c, "/"c)
        Else
            Return fi + suffix + Path.GetExtension(fileName)
        End If
    End Function

    ''' <summary>
    ''' Lets the user pick a target file and format, then passes the work to SaveImage. fileName
    ''' supplies the proposed name and, on the first call, the start folder.
    ''' </summary>
    Private Sub SaveImageAs(ByVal image As Bitmap, Optional ByVal fileName As String = "Unbenannt", Optional ByVal iptcData As IPTC = Nothing)
        ' A Static local in an instance method is kept per form across calls, so the dialog
        ' reopens in the folder used last time.
        Static lastFolder As String = Nothing

        If image Is Nothing Then Exit Sub
        Using dlg As New SaveFileDialog
            With dlg
                .AddExtension = True
                .CheckPathExists = True
                .CheckFileExists = False
                .FileName = Path.GetFileName(fileName)
                ' Path.GetDirectoryName throws on malformed paths; the empty Catch then keeps the
                ' dialog's default start folder.
                Try
                    If lastFolder IsNot Nothing Then
                        .InitialDirectory = lastFolder
                    Else
                        .InitialDirectory = Path.GetDirectoryName(fileName)
                    End If
                Catch
                End Try
                .Filter = "JPEG-File (*.jpeg;*.jpg;*.jpe;*.jfif)|*.jpg;*.jpeg;*.jpe;*.jfif|TIFF-File (*.tiff;*.tif)|*.tif;*.tiff|PNG-File (*.png)|*.png|GIF-File (*.gif)|*.gif|BITMAP-File (*.bmp;*.rle;*.dib)|*.bmp;*.dib;*.rle|WMPhoto-File (*.wdp)|*.wdp|Alle Dateien|*.*"
                .FilterIndex = 1
                .RestoreDirectory = True
                Select Case .ShowDialog(Me)
                    Case Windows.Forms.DialogResult.OK
                        ' Maps the chosen filter index to the exact strings that SaveImage's
                        ' Select Case accepts. An index outside 1 to 7 leaves filter Nothing, and
                        ' SaveImage then derives a filter from the extension.
                        Dim filter As String = Nothing
                        Select Case .FilterIndex
                            Case 1
                                filter = "*.jpg;*.jpeg;*.jpe;*.jfif"
                            Case 2
                                filter = "*.tif;*.tiff"
                            Case 3
                                filter = "*.png"
                            Case 4
                                filter = "*.gif"
                            Case 5
                                filter = "*.bmp;*.rle;*.dib"
                            Case 6
                                ' This literal must stay identical to the one in SaveImage's Case
                                ' list, or WMPhoto saves would not open the format dialog.
                                filter = "+.wdp"
                            Case 7
                                filter = "*.*"
                        End Select
                        Try
                            ' A False result (no image, or the format dialog not confirmed) leaves
                            ' the sub before the remembered folder is updated.
                            If SaveImage(.FileName, image, filter, iptcData) Then
                            Else
                                Exit Sub
                            End If
                        Finally
                        End Try
                End Select
                ' Reached after a cancelled dialog as well as after a confirmed save; with no file
                ' name the start folder is kept.
                If String.IsNullOrEmpty(.FileName) Then
                    lastFolder = .InitialDirectory
                Else
                    lastFolder = Path.GetDirectoryName(.FileName)
                End If
            End With
        End Using
    End Sub

    ''' <summary>
    ''' Builds a fresh Picture from the bitmap as an uncompressed TIFF, attaches the current
    ''' metadata to it, and lets dlgPictureSaveFormat write it. Returns True only when that dialog
    ''' ends with OK.
    ''' </summary>
    Private Function SaveImage(ByVal fileName As String, ByVal image As Bitmap, ByVal filter As String, Optional ByVal iptcData As IPTC = Nothing) As Boolean
        ' With no filter the lowercase extension is used, e.g. ".jpg". Only the strings in the
        ' Case list below open the format dialog, so any other value makes the function return
        ' False.
        If String.IsNullOrEmpty(filter) Then filter = Path.GetExtension(fileName).ToLower
        If image Is Nothing Then Return False
        Dim dirr As Boolean
        Dim pic As New RenraRia.Picture.Picture(New RenraRia.Picture.Tiff(image, RenraRia.Picture.Tiff.Compression.UnCompressed, 97), RenraRia.Picture.Type.TIFF)
        ' Exif is taken from the form's _Exif; the SubjectArea tag is then dropped from the new
        ' picture's Exif IFD.
        pic.ExifImport(Me._Exif)
        If pic.HasExif() Then
            With pic.ExifObject
                If .ExifExists() Then
                    With .GetIFDByDef(IFDPos.ExifIFD)
                        .TagDelete(ExifTag.SubjectArea)
                    End With
                End If
            End With
        End If

        ' An explicit iptcData wins; otherwise the IPTC of the picture currently shown is carried
        ' over.
        If iptcData IsNot Nothing Then
            pic.IPTCObject = iptcData.Data
        ElseIf Me._Picture IsNot Nothing Then
            pic.IPTCObject = Me._Picture.IPTCObject
        End If

        If Me._Picture IsNot Nothing AndAlso Me._Picture.HasXMP() Then
            ' Works on a clone, so deleting data here does not change the XMP of the picture on
            ' screen.
            Dim xmppacket As XMP.Document = Me._Picture.XMPDocument.CloneMe()
            Try
                ' Events stay suspended while the MP and MWG data are deleted from the clone's
                ' database; Finally resumes them even if a delete throws.
                xmppacket.SuspendEvents()
                Dim xmpWrite As New XMP.ConvertFromMP(Nothing, xmppacket.DataBase(), 0, 0)
                xmpWrite.Delete(False)
                Dim xmpWrite2 As New XMP.ConvertFromMWG(Nothing, xmppacket.DataBase())
                xmpWrite2.Delete(False)
            Finally
                xmppacket.ResumeEvents()
            End Try
            pic.XMPDocument = xmppacket
        End If
        dirr = False

        Select Case filter
            Case "*.jpg;*.jpeg;*.jpe;*.jfif", "*.tif;*.tiff", "*.png", "*.gif", "*.bmp;*.rle;*.dib", "+.wdp", "*.*", "*.jpg", "*.tif"
                ' The last argument is True only when Exif writing is set to UTF-8.
                Using dlg As New dlgPictureSaveFormat(fileName, pic, Path.GetExtension(fileName), AppFunctions.ExifWriteSupport = AppFunctions.ExifCharSet.UTF8)
                    Select Case dlg.ShowDialog(Me)
                        ' DialogResult.None shows resource message 17 and counts as not saved.
                        Case Windows.Forms.DialogResult.None
                            RenraRia.MessageBox.Message.Show(_Resources(17), "", RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                        Case Windows.Forms.DialogResult.OK
                            dirr = True
                    End Select
                End Using
        End Select

        If dirr Then Return True
        Return False
    End Function

    ''' <summary>
    ''' True while any ChangeType flag is pending.
    ''' </summary>
    Public ReadOnly Property Dirty As Boolean
        Get
            Return Me._Dirty <> ChangeType.Nothing
        End Get
    End Property

    ''' <summary>
    ''' Flags accumulate with Or, so Exif followed by XMP leaves both set until Save or ClearDirty.
    ''' The view is repainted first, listeners receive the combined flags, and the save timer
    ''' restarts, so Save runs only after a pause with no further change.
    ''' </summary>
    Protected Sub SetDirty(ByVal value As ChangeType)
        Me.ImageView.Invalidate()
        Me.ImageView.Update()
        Me._Dirty = Me._Dirty Or value
        RaiseEvent IsDirty(Me, Me._Dirty)
        Me.RestartSaveTimer()
    End Sub

    ''' <summary>
    ''' Drops all flags without raising IsDirty and without stopping the save timer.
    ''' </summary>
    Protected Sub ClearDirty()
        Me._Dirty = ChangeType.Nothing
    End Sub

    ''' <summary>
    ''' The _SaveAction guard makes a call that arrives while a save is running, e.g. from a
    ''' DataChanged handler, return at once. Finally clears the guard and ends the critical region
    ''' on every exit, including the early exit when nothing is dirty.
    ''' </summary>
    Public Sub Save()
        If Me._SaveAction Then Exit Sub
        Me._SaveAction = True
        Try
            Threading.Thread.BeginCriticalRegion()
            ' A manual save cancels the pending timer save.
            Me.SaveTimer.Stop()
            Select Case Me._Dirty
                Case ChangeType.Nothing : Exit Sub
            End Select

            If (Me._Dirty And (ChangeType.Exif Or ChangeType.IPTC)) > 0 Then
                ' Listeners receive only the Exif and IPTC bits, never the XMP bit.
                RaiseEvent DataChanged(Me, Me._Dirty And (ChangeType.Exif Or ChangeType.IPTC))
            End If

            If (Me._Dirty And ChangeType.XMP) > 0 Then
                ' The last figure found with an empty name is passed to NewRegion.
                Dim figures As List(Of WPImage.FigureItem) = Me.ImageView.GetFiguresByName("", True)
                If figures.Count > 0 Then
                    Me.NewRegion(figures(figures.Count - 1))
                End If
            End If

            ' Flags are cleared only after the handlers have run; an exception above leaves them
            ' set.
            Me._Dirty = ChangeType.Nothing
        Finally
            Me._SaveAction = False
            Threading.Thread.EndCriticalRegion()
        End Try
    End Sub

    ''' <summary>
    ''' Stop followed by Start restarts the full interval.
    ''' </summary>
    Private Sub RestartSaveTimer()
        Me.SaveTimer.Stop()
        Me.SaveTimer.Start()
    End Sub

    Private Sub SaveTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles SaveTimer.Tick
        ' Stopped first so the timer fires once per burst of changes.
        Me.SaveTimer.Stop()
        Me.Save()
    End Sub

    Private Sub btnSaveSpecial_ButtonClick(ByVal sender As Object, ByVal e As EventArgs)
        Me.btnSaveSpecial.ShowDropDown()
    End Sub

    ''' <summary>
    ''' Applies coordinates typed into the region dialog to the selected figure. An unnamed figure
    ''' becomes a new region and sets the Exif flag, an MWG-prefixed one sets the XMP flag, and any
    ''' other name just moves the figure with no dirty flag.
    ''' </summary>
    Private Sub dlgMWGRegion_CoordinateChanged(ByVal value As Rectangle) Handles _dlgMWGRegion.CoordinateChanged
        Dim fig As WPImage.FigureItem = Me.ImageView.SelectedFigure()
        If fig Is Nothing Then
        ElseIf fig.Name = "" Then
            With fig
                .Origin = value.Location
                .Dimensions = value.Size
            End With
            Me.NewRegion(fig)
            Me.SetDirty(ChangeType.Exif)
        ElseIf fig.Name.StartsWith(_MWGMarkerPrefix) Then
            ' For an MWGFigureItem the parent figure is moved and the item's coordinates are
            ' recomputed from it; other prefixed figures go through _ChangeMeta_RotateMirror.
            If TypeOf fig Is MWGFigureItem Then
                With DirectCast(fig, MWGFigureItem).ParentFigure
                    .Origin = value.Location
                    .Dimensions = value.Size
                End With
                Me.SetCoordinatesMWGFigureItem(DirectCast(fig, MWGFigureItem))
            Else
                With fig
                    .Origin = value.Location
                    .Dimensions = value.Size
                End With
                Me._ChangeMeta_RotateMirror(fig)
            End If
            Me.SetDirty(ChangeType.XMP)
        Else
            With fig
                .Origin = value.Location
                .Dimensions = value.Size
            End With
        End If
        Me.ImageView.Invalidate()
        Me.ImageView.Update()
    End Sub

    ''' <summary>
    ''' Opens or repositions the single region dialog, creating it again whenever it was never
    ''' created or was disposed by closing.
    ''' </summary>
    Private Sub ShowRegionDialog(ByVal sender As Object, ByVal e As EventArgs)
        Dim fig As WPImage.FigureItem = Me.ImageView.SelectedFigure()
        ' With no selection or a read-only figure the dialog opens without a region, centred on
        ' the image view: the view's location plus half its size minus half the dialog's size,
        ' converted to screen coordinates.
        If fig Is Nothing OrElse fig.ReadOnly Then
            If Me._dlgMWGRegion Is Nothing Then Me._dlgMWGRegion = New dlgMWGRegion(Me, Nothing)
            If Me._dlgMWGRegion.IsDisposed Then Me._dlgMWGRegion = New dlgMWGRegion(Me, Nothing)
            If Not Me._dlgMWGRegion.Visible Then Me._dlgMWGRegion.Show(Me)
            Me._dlgMWGRegion.Location = Me.ImageView.PointToScreen(Me.ImageView.Location + RenraRia.Dialog.Routinen.Graphics.SizeDivision(Me.ImageView.Size, 2) - RenraRia.Dialog.Routinen.Graphics.SizeDivision(Me._dlgMWGRegion.Size, 2))
        ElseIf fig.Name.StartsWith(_MWGMarkerPrefix) Then
            Dim frame As WPImage.LabelFigure = Me._GetFirmLabelByDraw(fig)

            Dim fig2 As MWGFigureItem = Me._GetMWGFigure(fig)
            ' A prefixed figure with no MWG item behind it opens nothing.
            If fig2 Is Nothing Then Return
            If Me._dlgMWGRegion Is Nothing Then Me._dlgMWGRegion = New dlgMWGRegion(Me, fig2.Region)
            If Me._dlgMWGRegion.IsDisposed Then Me._dlgMWGRegion = New dlgMWGRegion(Me, fig2.Region)
            Me._dlgMWGRegion.Location = Me.ImageView.PointToScreen(Me.ImageView.PointToView(Point.Ceiling(fig.Center)))
            Me._dlgMWGRegion.TabControl.TabPages(0).Enabled = True
            Try
                With fig2
                    ' Barcode regions open tab 2 and every other type opens tab 0; if reading the
                    ' region type throws, tab 0 is used.
                    Select Case .Region.Type
                        Case MWGRegionType.BarCode
                            Me._dlgMWGRegion.TabControl.SelectedIndex = 2
                        Case Else
                            Me._dlgMWGRegion.TabControl.SelectedIndex = 0
                    End Select
                End With
            Catch
                Me._dlgMWGRegion.TabControl.SelectedIndex = 0
            End Try
            Me._dlgMWGRegion.CoordinateChange(fig)
            If Not Me._dlgMWGRegion.Visible Then Me._dlgMWGRegion.Show(Me)
        Else
            ' Figures with any other name open tab 1, with tab 0 disabled.
            If Me._dlgMWGRegion Is Nothing Then Me._dlgMWGRegion = New dlgMWGRegion(Me, Nothing)
            If Me._dlgMWGRegion.IsDisposed Then Me._dlgMWGRegion = New dlgMWGRegion(Me, Nothing)
            Me._dlgMWGRegion.Location = Me.ImageView.PointToScreen(Me.ImageView.PointToView(Point.Ceiling(fig.Center)))
            Me._dlgMWGRegion.CoordinateChange(fig)
            Me._dlgMWGRegion.TabControl.SelectedIndex = 1
            Me._dlgMWGRegion.TabControl.TabPages(0).Enabled = False
            If Not Me._dlgMWGRegion.Visible Then Me._dlgMWGRegion.Show(Me)
        End If
    End Sub

    Private Sub SelectionDialogFromContextMenu(ByVal sender As Object, ByVal e As EventArgs)
        ' The context menu is hidden first, then the menu item's click handler runs as if it had
        ' been clicked.
        If Me.ImageViewContextMenu.Visible Then Me.ImageViewContextMenu.Hide()
        Me.tsmSelectionDialog.PerformClick()
    End Sub
End Class
