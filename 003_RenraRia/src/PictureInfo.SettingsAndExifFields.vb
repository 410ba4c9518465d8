Option Strict On
Option Explicit On

Imports RenraRia.Picture
Imports RenraRia.Types
Imports RenraRia.Initialization


Partial Public Class PictureInfo

  Inherits UserControl
  Implements Initable
  Implements RenraRia.Localization.ILocalizationResource

  #Region "Events"


  #End Region

  #Region "Enums, Structures & Interfaces"


  #End Region

  #Region "Constructor"


  #End Region

  #Region "Private Variables, Properties and Methodes"

  ''' <summary>
  ''' Inserts a two-cell row into the active grid at the tracked row position Y, then advances Y so
  ''' that repeated calls stack rows in call order. The first cell shows the item name and carries a
  ''' ValueItems tag, which SaveViewINI recognises by its type. The second cell shows the value
  ''' wrapped in dollar signs, so "ISO" becomes "$ISO$".
  ''' </summary>
  Private Sub CreateHeader(ByVal value As String, ByVal itemName As String)

    ' Only Y decides where the row goes; the column is set to 1 here and the insert does not use
    ' it.
    _ActiveGridCurrentCell.X = 1

    Dim zeile As New DataGridViewRow
    Dim item As ValueItems = New ValueItems With {.Name = itemName, .Value = "$" & value & "$", .Variable = "$" & value & "$", .Visible = False}
    zeile.Cells.Add(New DataGridViewTextBoxCell() With {.Value = itemName, .Tag = item})
    zeile.Cells.Add(New DataGridViewTextBoxCell() With {.Value = "$" & value & "$"})
    ' Insert shifts the row at Y and every row below it down by one, and the increment that
    ' follows keeps the next row after this one.
    _ActiveGrid4Event.Rows.Insert(_ActiveGridCurrentCell.Y, zeile)

    _ActiveGridCurrentCell.Y += 1

  End Sub

  Public Property DoInit As Boolean Implements Initable.DoInit
    Get
      Return _DoInit
    End Get
    Set(ByVal value As Boolean)
      _DoInit = value
    End Set
  End Property

  ''' <summary>
  ''' Reads the two settings, falling back to the values captured by InitDefaults. It then brings
  ''' the toolbar toggles to the stored visibility and passes the section to both grids and the
  ''' splitter container.
  ''' </summary>
  Public Sub LoadProperties(iniSection As INI.Section) Implements Initable.LoadProperties

    _HotTracking = iniSection.KeyExt(Me.Name & "_HotTracking", _InitHotTracking)
    _ToggleFullRowClick = iniSection.KeyExt(Me.Name & "_ToggleFullRowClick", _InitToggleFullRowClick)

    Dim isVisible As Boolean = iniSection.KeyExt(Me.Name & "_Visible", False)
    ' PerformClick toggles the button and runs its click handler, so the current state is checked
    ' first and the button is clicked only when it differs from the wanted state.
    If isVisible Then
      If tsbExif.Checked = False Then tsbExif.PerformClick()
    Else
      Dim visi As Boolean = Me.tsbExif.Checked
      If visi = True Then tsbExif.PerformClick()
    End If
    isVisible = iniSection.KeyExt(Me.Name & "_Visible", False)
    If isVisible Then
      If tsbIPTC.Checked = False Then tsbIPTC.PerformClick()
    Else
      Dim visi As Boolean = Me.tsbIPTC.Checked
      If visi = True Then tsbIPTC.PerformClick()
    End If
    ' The grids load their own settings first. The control-level HotTracking and
    ' ToggleFullRowClick are assigned afterwards, so these values win over whatever the grids
    ' read.
    _IPTCGrid.LoadProperties(iniSection)
    _ExifGrid.LoadProperties(iniSection)
    _IPTCGrid.HotTracking = _HotTracking
    _ExifGrid.HotTracking = _HotTracking
    _IPTCGrid.ToggleFullRowClick = _ToggleFullRowClick
    _ExifGrid.ToggleFullRowClick = _ToggleFullRowClick
    scInfo.LoadProperties(iniSection)

  End Sub
  ''' <summary>
  ''' Every key this control writes or reads is prefixed with this name, so two instances sharing
  ''' one section need distinct names.
  ''' </summary>
  Public Shadows Property Name As String
    Get
      Return MyBase.Name
    End Get
    Set(value As String)
      MyBase.Name = value
    End Set
  End Property

  ''' <summary>
  ''' Captures the current values as the defaults used by the LoadProperties fallbacks and by
  ''' ResetProperties, so it has to run before either of them.
  ''' </summary>
  Public Sub InitDefaults() Implements Initable.InitDefaults

    scInfo.InitDefaults()
    _InitHotTracking = _HotTracking
    _InitToggleFullRowClick = Me.ToggleFullRowClick

  End Sub
  ''' <summary>
  ''' Unchecks each toggle through a click so that its handler runs. It then centres the splitter,
  ''' resets the children and restores the defaults captured by InitDefaults.
  ''' </summary>
  Public Sub ResetProperties() Implements Initable.ResetProperties

    If Me.tsbExif.Checked Then Me.tsbExif.PerformClick()
    If Me.tsbIPTC.Checked Then Me.tsbIPTC.PerformClick()
    If Me.btnLeftEdit.Checked Then Me.btnLeftEdit.PerformClick()
    If Me.btnRightEdit.Checked Then Me.btnRightEdit.PerformClick()
    ' Shifting right by one halves the width with integer truncation, so a width of 801 gives 400.
    scInfo.SplitterDistance = (scInfo.Width >> 1)
    _IPTCGrid.ResetProperties()
    _ExifGrid.ResetProperties()
    scInfo.ResetProperties()
    _HotTracking = _InitHotTracking
    _ToggleFullRowClick = _InitToggleFullRowClick

  End Sub
  ''' <summary>
  ''' Writes the keys that LoadProperties reads and delegates to the grids and the splitter. It ends
  ''' with Save, which also writes the row layouts of both grids.
  ''' </summary>
  Public Sub SaveProperties(iniSection As INI.Section) Implements Initable.SaveProperties

    iniSection.Key(Me.Name & "_Visible") = Me.tsbExif.Checked
    iniSection.Key(Me.Name & "_Visible") = Me.tsbIPTC.Checked
    iniSection.Key(Me.Name & "_HotTracking") = _HotTracking
    iniSection.Key(Me.Name & "_ToggleFullRowClick") = _ToggleFullRowClick
    _IPTCGrid.SaveProperties(iniSection)
    _ExifGrid.SaveProperties(iniSection)
    scInfo.SaveProperties(iniSection)
    Save()
  End Sub

  ''' <summary>
  ''' neu aufgenommene Bezeichnungen werden in die INI geschrieben
  ''' </summary>
  Public Sub Save(Optional clearDirty As Boolean = True)
    ' The optional flag lets a caller write the layouts while keeping the control marked dirty.
    SaveViewINI(grdLeft)
    SaveViewINI(grdRight)
    If clearDirty = True Then _Dirty = False
  End Sub

  ''' <summary>
  ''' Exit Do makes the loop run at most once, so it acts as a guard that skips loading when the
  ''' view INI has no file name. A fresh FileBase is opened on the same path so that both grids are
  ''' rebuilt from the file.
  ''' </summary>
  Public Sub LoadData() ' vorhandene Bezeichnungen werden aus der INI geladen
    Dim path As String = _ViewINI.FileName
    Do While Not String.IsNullOrEmpty(path)
      _ViewINI = Nothing
      _ViewINI = New INI.FileBase(path)
      CreateGrid(grdLeft, _ViewINI.Item(""))
      CreateGrid(grdRight, _ViewINI.Item(""))
      Exit Do
    Loop
  End Sub

  ''' <summary>
  ''' Rebuilds the grid's section from its rows in display order. Each row's kind is told by the
  ''' type of the tag in its first cell, and rows with any other tag write nothing. Keys carry the
  ''' row index, so row 3 writes to "H3".
  ''' </summary>
  Private Sub SaveViewINI(ByVal grid As DataGridView)
    Dim section As INI.Section = Nothing
    Select Case grid.Name
      Case ""
        section = _ViewINI.Item("")
      Case ""
        section = _ViewINI.Item("")
    End Select
    ' Clearing first means rows removed from the grid leave no keys behind. The grid's name must
    ' match a case above, otherwise section is still Nothing at this point.
    section.Clear()
    For i As Integer = 0 To grid.RowCount - 1
      Dim row As DataGridViewRow = grid.Rows(i)
      Select Case True
        Case TypeOf row.Cells(0).Tag Is HeaderItems
          Dim header As HeaderItems = DirectCast(row.Cells(0).Tag, HeaderItems)
          section.Key("H" & i.ToString) = ""

          section.Key("H" & i.ToString) = header.Name
          section.Key("H" & i.ToString) = header.ForeColor.Name
          section.Key("H" & i.ToString) = header.BackColor.Name
          section.Key("H" & i.ToString) = header.Open
        Case TypeOf row.Cells(0).Tag Is ValueItems
          Dim value As ValueItems = DirectCast(row.Cells(0).Tag, ValueItems)
          section.Key("H" & i.ToString) = ""
          section.Key("H" & i.ToString) = value.Name
          section.Key("H" & i.ToString) = value.Variable
      End Select
    Next
    ' The file is written and then still flagged as changed.
    _ViewINI.Save(False)
    _ViewINI.IsChanged = True
  End Sub

  ''' <summary>
  ''' GetType returns the runtime type, so a derived control reports its own type.
  ''' </summary>
  Public ReadOnly Property SourceType As System.Type Implements Initable.SourceType
    Get
      Return Me.GetType
    End Get
  End Property

#End Region

#Region "PictureTag"


#End Region

#Region "Tiff"

  ''' <summary>
  ''' A change in any of these fields only marks the control dirty; no tag is written here.
  ''' </summary>
  Private Sub ExifValue_ValueChanged() Handles staProgram.ValueChanged, staFNumber.ValueChanged, _
        staExposure.ValueChanged, staMake.ValueChanged, staModel.ValueChanged, _
        staEV.ValueChanged, staFocalLength.ValueChanged, staISO.ValueChanged

    Me.Dirty = True
  End Sub

  ''' <summary>
  ''' Writes the rating to the first page's IFD and does nothing when no Tiff is loaded. A rating of
  ''' 0 removes the Rating tag instead of storing zero. The percent tag is deleted before it is
  ''' added, so the old value is replaced rather than kept alongside.
  ''' </summary>
  Private Sub Rating_ValueChanged(ByVal sender As Control) Handles Rating.ValueChanged

    Dim IFD0 As IFD
    Dim currentTiff As Tiff = _Tiff
    If currentTiff Is Nothing Then Exit Sub
    IFD0 = _Tiff.Page(0)

    Select Case Me.Rating.Rating
      Case 0
        IFD0.TagDelete(ExifTag.Rating)
      Case Else
        IFD0.TagAdd(ExifTag.Rating, Me.Rating.Rating)
    End Select

    IFD0.TagDelete(ExifTag.RatingPercent)
    IFD0.TagAdd(ExifTag.RatingPercent, Me.Rating.RatingPercent)
    Me.Dirty = True
  End Sub

#End Region

#Region "Special Tags"

  Private Sub staDateTimeOriginal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles staDateTimeOriginal.Click

    editDateTimeOriginal()
  End Sub

  ''' <summary>
  ''' Enter opens the same editor as a click and suppresses the key. Delete clears the field and
  ''' removes both the original and the digitized tags. The field is marked bold and dirty only when
  ''' an Exif IFD exists.
  ''' </summary>
  Private Sub staDateTimeOriginal_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

    Select Case e.KeyData
      Case Keys.Enter
        editDateTimeOriginal()
        e.SuppressKeyPress = True
        e.Handled = True

      Case Keys.Delete
        ' An empty field has nothing to delete, so handling ends without touching the tags.
        If String.IsNullOrEmpty(staDateTimeOriginal.Text) Then
          Exit Select
        End If
        staDateTimeOriginal.Text = ""
        Dim exifIfd As RenraRia.Picture.IFD = _Tiff.GetIFDByDef(RenraRia.Picture.IFDPos.ExifIFD)
        If exifIfd IsNot Nothing Then
          exifIfd.TagDelete(ExifTag.DateTimeOriginal)
          exifIfd.TagDelete(ExifTag.DateTimeDigitized)
          exifIfd = Nothing

          _DateTimeOriginalDirty = True
          staDateTimeOriginal.Font = New Drawing.Font(staDateTimeOriginal.Font, FontStyle.Bold)
          Me.Dirty = True
        End If
    End Select

  End Sub

  ''' <summary>
  ''' Returns early when there is no picture, the picture is read-only or no Tiff is loaded. The
  ''' dialog is seeded with the field text, or with the current time when the field is empty.
  ''' Original and digitized always receive the same value. Offset tags are written only when the
  ''' dialog reports an offset and are removed otherwise, so no stale offset remains.
  ''' </summary>
  Private Sub editDateTimeOriginal()

    If _Picture Is Nothing Then Exit Sub
    If _Picture.IsReadOnly Then Exit Sub
    If _Tiff Is Nothing Then Exit Sub
    Dim value As String = staDateTimeOriginal.Text

    If String.IsNullOrEmpty(value) Then
      value = Now.ToString
    End If

    Using dlg As New dlgDateTime(New UTCDateTime(value))
      Select Case dlg.ShowDialog
        Case Windows.Forms.DialogResult.OK
          Dim UTCTime As UTCDateTime = dlg.GetUTCTime
          If dlg.HasGuiltyUTCOffset Then
            staDateTimeOriginal.Text = UTCTime.ToString
          Else
            staDateTimeOriginal.Text = dlg.GetDateTime.ToString
          End If

          ' The Exif IFD is created when it is missing and then fetched again, because TagAdd
          ' needs an existing IFD.
          Dim exifIfd As IFD = _Tiff.GetIFDByDef(IFDPos.ExifIFD)
          If exifIfd Is Nothing Then
            _Tiff.ExifCreate()
            exifIfd = _Tiff.GetIFDByDef(IFDPos.ExifIFD)
          End If

          exifIfd.TagAdd(ExifTag.DateTimeOriginal, dlg.GetExifDateTime, TIFF_IFDType.Unknown)
          exifIfd.TagAdd(ExifTag.DateTimeDigitized, dlg.GetExifDateTime, TIFF_IFDType.Unknown)

          ' The string variable is reused to hold the offset text written to both offset tags.
          value = UTCTime.UTCOffset(False)
          If dlg.HasGuiltyUTCOffset Then
            exifIfd.TagAdd(ExifTag.OffsetTimeOriginal, value, TIFF_IFDType.Unknown)
            exifIfd.TagAdd(ExifTag.OffsetTimeDigitized, value, TIFF_IFDType.Unknown)
          Else
            exifIfd.TagDelete(ExifTag.OffsetTimeOriginal)
            exifIfd.TagDelete(ExifTag.OffsetTimeDigitized)
          End If
          exifIfd = Nothing

          dlg.Close()

          ' The bold font marks the field as edited.
          _DateTimeOriginalDirty = True
          staDateTimeOriginal.Font = New Drawing.Font(staDateTimeOriginal.Font, FontStyle.Bold)
          Me.Dirty = True
      End Select
    End Using
  End Sub

  ''' <summary>
  ''' Fills the DPI field, the unit label and the print size from the picture's DPI. _DPIIntern
  ''' stays set for the whole run and is cleared in Finally, even on an early Exit Sub. This lets
  ''' TextChanged ignore the text this method writes.
  ''' </summary>
  Private Sub showDPI()

    Try
      _DPIIntern = True

      If _Picture Is Nothing Then
        staDPI.Text = ""
        staDPI.ReadOnly = True
        staDPI.ForeColor = Drawing.SystemColors.WindowText
        Exit Sub
      End If
      ' False Or x equals x, so the field is editable exactly when the picture is not read-only.
      staDPI.ReadOnly = False Or _Picture.IsReadOnly

      Dim dpiInfo As DPI
      ' A failure while reading the DPI is treated the same as having no DPI information.
      Try
        dpiInfo = _Picture.DPI
      Catch ex As Exception
        dpiInfo = Nothing
      End Try

      If dpiInfo Is Nothing Then
        labDPI.Text = ""
        staDPI.Text = ""
        Exit Sub
      End If

      labDPI.Text = dpiInfo.Unit.ToString

      ' -1 marks a resolution that could not be read, and the display is cleared only when both
      ' resolutions failed.
      Dim xdpi As Double = -1.0#
      Dim ydpi As Double = -1.0#
      Try
        xdpi = Math.Round(dpiInfo.XResolution.ToDouble, 2)
      Catch
      End Try
      Try
        ydpi = Math.Round(dpiInfo.YResolution.ToDouble, 2)
      Catch
      End Try

      Select Case staDPI.ReadOnly
        Case False
          staDPI.ForeColor = Color.Green
        Case True
          staDPI.ForeColor = Drawing.SystemColors.WindowText
      End Select

      If Not (xdpi > -1.0# OrElse ydpi > -1.0#) Then
        staDPI.Text = ""
        labDPI.Text = ""
        Exit Sub
      End If

      ' Equal resolutions show a single number; otherwise both appear, so 72 and 96 give "72; 96",
      ' the form staDPI_Leave splits apart again.
      If xdpi = ydpi Then
        staDPI.Text = Math.Round(xdpi, 2).ToString
      Else
        staDPI.Text = Math.Round(xdpi, 2).ToString & "; " & Math.Round(ydpi, 2).ToString
      End If

      Dim pic As RenraRia.Picture.Picture = _Picture
      Select Case dpiInfo.Unit
        Case DPIUnit.Unit
          labDPI.Text = ""
          staPrintSize.Text = Math.Round(pic.Width / xdpi, 2).ToString & "  x  " & Math.Round(pic.Height / ydpi, 2).ToString
        Case DPIUnit.DPI
          labDPI.Text = "DPI"
          ' Pixels divided by dpi gives inches, and multiplying by 2.54 gives centimetres: 3000 px
          ' at 300 dpi is 10 in, or 25.4 cm.
          staPrintSize.Text = Math.Round(pic.Width / xdpi * 2.54, 1).ToString & " cm  x  " & Math.Round(pic.Height / ydpi * 2.54, 1).ToString & " cm"
        Case DPIUnit.DPCM
          labDPI.Text = "dpcm"
          ' Pixels divided by dots per centimetre gives centimetres directly: 3000 px at 118.11
          ' dpcm is about 25.4 cm.
          staPrintSize.Text = Math.Round(pic.Width / xdpi, 1).ToString & " cm  x  " & Math.Round(pic.Height / ydpi, 1).ToString & " cm"
        Case Else
          labDPI.Text = "mit " & dpiInfo.Unit.ToString & "("
          staPrintSize.Text = Math.Round(pic.Width / xdpi, 1).ToString & "  x  " & Math.Round(pic.Height / ydpi, 1).ToString
      End Select
      pic = Nothing
    Finally
      _DPIIntern = False
    End Try
  End Sub

  ''' <summary>
  ''' Acts only after a user edit. Empty text shows a message and redisplays the stored value. The
  ''' text is split on ";" into x and y, and each part becomes a fraction. Errors while assigning to
  ''' the picture are swallowed, but the control is still marked dirty and the display is refreshed
  ''' from the picture.
  ''' </summary>
  Private Sub staDPI_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles staDPI.Leave

    If _DPIDirty = False Then Exit Sub
    If String.IsNullOrEmpty(staDPI.Text) Then
      RenraRia.MessageBox.Message.Show(_Resources(1), "", RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
      showDPI()
      Exit Sub
    End If
    Dim newDPI As New DPI, fract() As String, xys() As String
    fract = staDPI.Text.Split(New Char() {";"c})
    If fract.Length = 1 Then
      ' A single value is used for both axes, and "-" is accepted as the fraction bar: "300" gives
      ' 300 for x and y, and "3-2" becomes "3/2" for both.
      ReDim Preserve fract(1)
      fract(0) = fract(0).Trim.Replace("-", "/")
      fract(1) = fract(0)
    End If
    ' Dots and slashes are removed before IsNumeric, so "72.5" and "144/2" both pass this check.
    If Not IsNumeric(fract(0).Replace(".", "").Replace("/", "")) OrElse _
          Not IsNumeric(fract(1).Replace(".", "").Replace("/", "")) Then
      RenraRia.MessageBox.Message.Show(Me, _Resources(2), "", RenraRia.MessageBox.eIcon.Information, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
      showDPI()
      Exit Sub
    End If

    ' The unit is recovered from the label text that showDPI set; any unknown label falls back to
    ' DPI.
    Select Case labDPI.Text
      Case ""
        newDPI.Unit = DPIUnit.Unit
      Case "DPI"
        newDPI.Unit = DPIUnit.DPI
      Case "dpcm"
        newDPI.Unit = DPIUnit.DPCM
      Case Else
        newDPI.Unit = DPIUnit.DPI
    End Select

    ' "a/b" becomes numerator a and denominator b, a decimal goes through Val, and anything else
    ' becomes a whole number through CUInt.
    If fract(0).Contains("/") Then
      xys = fract(0).Split(New Char() {"/"c})
      newDPI.XResolution = New Bruch_UINT(CUInt(xys(0)), CUInt(xys(1)))
    ElseIf fract(0).Contains(".") Then
      newDPI.XResolution = New Bruch_UINT(Val(fract(0)))
    Else
      newDPI.XResolution = New Bruch_UINT(CUInt(fract(0)))
    End If

    If fract(1).Contains("/") Then
      xys = fract(1).Split(New Char() {"/"c})
      newDPI.YResolution = New Bruch_UINT(CUInt(xys(0)), CUInt(xys(1)))
    ElseIf fract(1).Contains(".") Then
      newDPI.YResolution = New Bruch_UINT(Val(fract(1)))
    Else
      newDPI.YResolution = New Bruch_UINT(CUInt(fract(1)))
    End If

    Try
      _Picture.DPI = newDPI
    Catch

    End Try
    Me.Dirty = True
    showDPI()
  End Sub

  ''' <summary>
  ''' The first user edit makes the field bold and sets _DPIDirty, which Leave requires. Text
  ''' written by showDPI is skipped through _DPIIntern, and later edits are skipped because the flag
  ''' is already set.
  ''' </summary>
  Private Sub staDPI_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles staDPI.TextChanged

    If _DPIIntern Then Exit Sub
    If _DPIDirty Then Exit Sub
    staDPI.Font = New Drawing.Font(staDPI.Font, FontStyle.Bold)
    _DPIDirty = True
  End Sub

#End Region

#Region "TypeConverter"


#End Region

End Class
