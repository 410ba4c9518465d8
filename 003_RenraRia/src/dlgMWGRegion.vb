' Edits one MWG region of a picture view, or only the bounds of a single image figure, depending
' on which constructor builds the form. In region mode SetRegion loads a region into the text
' boxes, type combo and AF checkbox, edits set _Dirty, and Update_MWGRegion writes the controls
' back when another region is loaded, when Cancel is pressed or when the MWGRegion property is
' set. Prev and Next buttons, Alt+arrow keys and Enter walk through the view's figures, skipping
' read-only ones. Coordinate edits raise CoordinateChanged, and the shared _CoordinateChangeIntern
' flag makes control events caused by code exit early instead of looping back as new edits.
Imports RenraRia.Picture.XMP
Imports RenraRia.Picture.Tiff

Public Class dlgMWGRegion

#Region "Declarations"

    ''' <summary>
    ''' Region whose values the controls show; edits reach it only through Update_MWGRegion.
    ''' </summary>
    Private _Region As MWGRegion
    ''' <summary>
    ''' True while the controls hold edits not yet written to _Region; set by the edit handlers and
    ''' OnDeactivate, cleared by SetRegion and btnReset_Click.
    ''' </summary>
    Private _Dirty As Boolean = False
    ''' <summary>
    ''' Stays Nothing in figure mode.
    ''' </summary>
    Private _ViewPicture As ViewPicture
    ''' <summary>
    ''' Taken from Clone of the application AutoComplete, and only when one exists; otherwise it
    ''' stays Nothing and each AutoComplete handler checks for that before use.
    ''' </summary>
    Private WithEvents _AutoComplete As AutoComplete
    Private _AutoCompleteDelimiter As String = System.String.Empty
    ' Namen der MWG-Figuren der Ansicht beginnen so.
    Private Const ITEM_IDENT As String = ViewPicture._MWGMarkerPrefix

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Region mode: keeps the view and region for dlgMWGRegion_Load, which fills the controls. The
    ''' guard is raised around InitializeComponent so ValueChanged and CheckedChanged events fired
    ''' while the designer sets initial values exit early instead of raising CoordinateChanged or
    ''' changing the view's origin.
    ''' </summary>
    Public Sub New(ByVal vp As ViewPicture, ByVal r As MWGRegion)

        ' Dieser Aufruf ist für den Designer erforderlich.
        _CoordinateChangeIntern = True
        InitializeComponent()
        HelpProvider.HelpNamespace = AppFunctions.HelpProvider
        _CoordinateChangeIntern = False

        ' Initialisierungen nach dem Aufruf InitializeComponent() hinzufügen.
        _Dirty = False
        _Region = r
        _ViewPicture = vp
        If AppFunctions.AutoComplete IsNot Nothing Then ' without a replace file the IPTC tab has no auto completion
            _AutoComplete = AppFunctions.AutoComplete.Clone
            _AutoCompleteDelimiter = _AutoComplete.Delimiter
        End If
    End Sub

    ''' <summary>
    ''' Figure mode, for a WPImage figure without a region: _ViewPicture and _Region stay Nothing,
    ''' and a non-Nothing _FigureItem is what dlgMWGRegion_CoordinateChanged checks before it acts.
    ''' </summary>
    Public Sub New(ByVal im As WPImage, ByVal f As WPImage.FigureItem)

        ' Dieser Aufruf ist für den Designer erforderlich.
        _CoordinateChangeIntern = True
        InitializeComponent()
        HelpProvider.HelpNamespace = AppFunctions.HelpProvider
        _CoordinateChangeIntern = False

        ' Initialisierungen nach dem Aufruf InitializeComponent() hinzufügen.
        _Dirty = False
        Me.Text = f.Name

        Dim ct As TableLayoutPanel = Me.tlpCoord
        ' Moves the coordinate table out of its tab into the master table and drops the tab
        ' control, the navigation row, the MWG field table and the origin selector with its label.
        ' TabControl and tlpMWG are set to Nothing because OnShown and OnDeactivate test them to
        ' tell the two modes apart.
        Me.tabCoordinate.Controls.Remove(Me.tlpCoord)
        Me.tlpMaster.SuspendLayout()
        Me.tlpMaster.Controls.Remove(Me.tlpNavigation)
        Me.tlpMaster.Controls.Remove(Me.TabControl)
        Me.tlpNavigation.Dispose()
        Me.TabControl.Dispose()
        Me.TabControl = Nothing
        Me.tlpMWG.Dispose()
        Me.tlpMWG = Nothing
        Me.tlpMaster.Controls.Add(Me.tlpCoord)
        Me.tlpMaster.SetColumn(Me.tlpCoord, 0)
        Me.tlpMaster.SetRow(Me.tlpCoord, 0)
        Me.tlpCoord.Controls.Remove(Me.tlbOrigin)
        Me.tlpCoord.Controls.Remove(Me.labOrigin)
        Me.tlbOrigin.Dispose()
        Me.labOrigin.Dispose()
        Me.tlpMaster.ResumeLayout(True)

        ' _ImageView and _FigureItem are assigned before the boxes are filled, since each Value
        ' assignment below runs numX_ValueChanged, and the coordinate handler returns at once
        ' while _FigureItem is Nothing.
        _ImageView = im
        _FigureItem = f
        If f IsNot Nothing Then
            Dim r As RectangleF = f.ActionBounds
            Me.numX.Value = CType(r.X, Decimal)
            Me.numY.Value = CType(r.Y, Decimal)
            Me.numWidth.Value = CType(r.Width, Decimal)
            Me.numHeight.Value = CType(r.Height, Decimal)
        End If

        ' The form then sizes itself to the master table: auto size with GrowAndShrink, a fixed
        ' tool-window border, and a minimum size read after layout so the coordinate table fits.
        Me.tlpMaster.Dock = DockStyle.Top
        Me.tlpMaster.AutoSize = True
        Me.tlpMaster.AutoSizeMode = AutoSizeMode.GrowAndShrink
        Me.tlpMaster.PerformLayout()
        Me.AutoSize = True
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MinimumSize = New Size(Me.tlpMaster.Width, Me.tlpMaster.Height)
        Me.PerformLayout()

    End Sub

#End Region

#Region "Form Events"

    ''' <summary>
    ''' Discards edits: clearing _Dirty first keeps SetRegion from writing the controls back, so the
    ''' same region is reloaded unchanged.
    ''' </summary>
    Private Sub btnReset_Click(sender As Object, e As EventArgs) Handles btnReset.Click
        _Dirty = False
        SetRegion(_Region)
    End Sub

    ''' <summary>
    ''' Pending edits are written into the current region before the form closes, so they are kept.
    ''' </summary>
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        If _Dirty Then
            If _Region IsNot Nothing Then
                Me.Update_MWGRegion(_Region)
            End If
        End If
        Me.Close()
    End Sub

    ''' <summary>
    ''' Puts the caret on the first field of the visible tab: the name box on tab 0, X on tab 1. In
    ''' figure mode the tab control is Nothing and focus is left as it is.
    ''' </summary>
    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        'Focus
        If Me.TabControl IsNot Nothing Then
            With Me.TabControl
                If .SelectedIndex = 0 Then
                    Me.txtName.Focus()
                ElseIf .SelectedIndex = 1 Then
                    Me.numX.Focus()
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Clamps a requested rectangle into the image, applies it to _FigureItem, then refreshes the
    ''' boxes and repaints. Example with a 100 x 80 image: X=90, Y=10, W=20, H=5 gives X+W=110, over
    ''' 100, so X becomes 80 and the figure ends at 80,10,20,5. A negative X or Y is raised to 0.
    ''' </summary>
    Private Sub dlgMWGRegion_CoordinateChanged(ByVal NewCoordinates As Rectangle) Handles Me.CoordinateChanged
        If _FigureItem Is Nothing Then Return

        Dim ImgDim As SizeF = _ImageView.BaseFigure.Dimensions

        ' Eckpunkte relativ zum Bild
        If NewCoordinates.X < 0 OrElse NewCoordinates.Y < 0 Then
            NewCoordinates.Location = New Point(Math.Max(NewCoordinates.X, 0), Math.Max(NewCoordinates.Y, 0))
        ElseIf NewCoordinates.X >= ImgDim.Width OrElse NewCoordinates.Y >= ImgDim.Height Then
            _FigureItem.Origin = New PointF(Math.Min(NewCoordinates.X, ImgDim.Width - 1), Math.Min(NewCoordinates.Y, ImgDim.Height - 1))
        End If

        ' Größe und Rand überprüfen
        NewCoordinates.Width = Math.Max(NewCoordinates.Width, 1)
        ' Zero or negative sizes become 1 pixel; a rectangle running past the right or bottom edge
        ' is then shifted left or up by its overflow, keeping its size.
        NewCoordinates.Height = Math.Max(NewCoordinates.Height, 1)
        If NewCoordinates.X + NewCoordinates.Width > ImgDim.Width Then
            NewCoordinates.X = CType(ImgDim.Width - NewCoordinates.Width, Integer)
        End If
        If NewCoordinates.Y + NewCoordinates.Height > ImgDim.Height Then
            NewCoordinates.Y = CType(ImgDim.Height - NewCoordinates.Height, Integer)
        End If
        ' The intersection trims what is still outside, e.g. a 120 wide rectangle on a 100 wide
        ' image is shifted to X=-20 above and cut back to 0..100 here.
        Dim r As RectangleF = RectangleF.Intersect(NewCoordinates, _ImageView.BaseFigure.ActionBounds)

        ' Returning when nothing changed skips the control update and the repaint.
        If r.Location = _FigureItem.Origin AndAlso r.Size = _FigureItem.Dimensions Then Return

        _FigureItem.Origin = r.Location
        _FigureItem.Dimensions = r.Size

        ' Kontrollen aktualisieren
        r = _FigureItem.ActionBounds
        ' Bounds are read back from ActionBounds, and the guard keeps these assignments from
        ' raising CoordinateChanged again.
        _CoordinateChangeIntern = True
        Try
            Me.numX.Value = CType(r.X, Decimal)
            Me.numY.Value = CType(r.Y, Decimal)
            Me.numWidth.Value = CType(r.Width, Decimal)
            Me.numHeight.Value = CType(r.Height, Decimal)
        Finally
            _CoordinateChangeIntern = False
        End Try

        ' View aktualisieren
        _ImageView.Invalidate()
        ' Invalidate marks the view for repainting and Update paints it at once, so the figure
        ' follows the typed values immediately.
        _ImageView.Update()
    End Sub

    ''' <summary>
    ''' Region mode only. The _Region set by the constructor is loaded with _Dirty still False, so
    ''' SetRegion writes nothing back. The name, title and bar-code boxes get suggestions from the
    ''' IPTC favorites values; the description box does not. chkAFFieldLock shows the inverse of
    ''' MWG_AFFieldsEditable, and setting it fires chkAFFieldLock_CheckedChanged, which stores the
    ''' same value back.
    ''' </summary>
    Private Sub dlgMWGRegion_Load(sender As Object, e As EventArgs) Handles Me.Load
        If _ViewPicture IsNot Nothing Then
            'Daten
            Me.SetRegion(_Region)
            'AutoComplete
            txtName.AutoCompleteMode = AutoCompleteMode.SuggestAppend
            txtName.AutoCompleteSource = AutoCompleteSource.CustomSource
            txtTitle.AutoCompleteMode = AutoCompleteMode.SuggestAppend
            txtTitle.AutoCompleteSource = AutoCompleteSource.CustomSource
            txtBarCodeValue.AutoCompleteMode = AutoCompleteMode.SuggestAppend
            txtBarCodeValue.AutoCompleteSource = AutoCompleteSource.CustomSource
            Dim favorites As INI.Section = AppFunctions.IPTCFavorites
            If favorites IsNot Nothing Then
                txtName.AutoCompleteCustomSource.AddRange(favorites.Values)
                txtTitle.AutoCompleteCustomSource.AddRange(favorites.Values)
                txtBarCodeValue.AutoCompleteCustomSource.AddRange(favorites.Values)
            End If
            'Active
            Me.chkAFFieldLock.Checked = Not _ViewPicture.MWG_AFFieldsEditable
        End If
    End Sub

    ''' <summary>
    ''' Setting goes through SetRegion, so pending edits are written into the previous region before
    ''' the new one is shown.
    ''' </summary>
    Public Property MWGRegion As MWGRegion
        Set(ByVal value As MWGRegion)
            Me.SetRegion(value)
        End Set
        Get
            Return _Region
        End Get
    End Property

    ''' <summary>
    ''' Region mode only: LeaveAction runs on the focused WPTextBox before the Dirty flags of the
    ''' four text boxes are read, and any flagged box marks the dialog dirty. Nothing is written to
    ''' the region here; that happens in SetRegion, on Cancel or through the property setter.
    ''' </summary>
    Protected Overrides Sub OnDeactivate(e As EventArgs)
        If Me.tlpMWG IsNot Nothing Then
            'Focus aktueller Control letzten Entwurf
            For Each ct As System.Windows.Forms.Control In Me.tlpMWG.Controls
                If TypeOf ct Is WPTextBox Then If ct.Focused Then CType(ct, WPTextBox).LeaveAction()
            Next
            'Geänderte Daten
            If txtName.Dirty = True OrElse txtDescription.Dirty = True OrElse txtTitle.Dirty = True OrElse txtBarCodeValue.Dirty = True Then
                _Dirty = True
            End If
        End If
        MyBase.OnDeactivate(e)
    End Sub

    Protected Overrides Sub OnActivated(e As EventArgs)
        MyBase.OnActivated(e)
    End Sub

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        MyBase.OnFormClosing(e)
    End Sub

#End Region

#Region "Sub Functions"

    ''' <summary>
    ''' Pending edits go to the old region first, then _Dirty is cleared and the controls are filled
    ''' from the new one; Nothing clears and disables every field. The combo index must match
    ''' Update_MWGRegion: 0 Nothing, 1 Face, 2 Pet, 3 BarCode, 4 Focus.
    ''' </summary>
    Public Sub SetRegion(ByVal region As MWGRegion)
        If _Region IsNot Nothing AndAlso _Dirty Then Me.Update_MWGRegion(_Region)
        _Dirty = False
        _Region = region
        If _Region Is Nothing Then
            txtTitle.Clear()
            txtBarCodeValue.Clear()
            txtName.Clear()
            txtDescription.Clear()
            cmbType.SelectedIndex = -1
            txtTitle.Enabled = False
            txtBarCodeValue.Enabled = False
            txtName.Enabled = False
            txtDescription.Enabled = False
            cmbType.Enabled = False
            chkAFActive.Checked = False
            chkAFActive.Enabled = False
            Exit Sub
        End If
        txtTitle.Data = _Region.Title
        txtName.Data = _Region.Name
        txtDescription.Data = _Region.Description
        txtBarCodeValue.Data = _Region.BarCodeValue
        chkAFActive.Checked = _Region.Data.Active
        Select Case _Region.Type
            Case MWGRegionType.Nothing
                cmbType.SelectedIndex = 0
            Case MWGRegionType.Face
                cmbType.SelectedIndex = 1
            Case MWGRegionType.Pet
                cmbType.SelectedIndex = 2
            ' A focus region shows no text: the boxes are emptied right after being filled, and
            ' only the AF checkbox stays usable.
            Case MWGRegionType.Focus
                txtTitle.Clear()
                txtBarCodeValue.Clear()
                txtName.Clear()
                txtDescription.Clear()
                cmbType.SelectedIndex = 4
                chkAFActive.Enabled = True
            Case MWGRegionType.BarCode
                cmbType.SelectedIndex = 3
        End Select
        ' Enabled states are set last, so they replace the disabling left behind by an earlier
        ' Nothing region.
        SetControlEnabled(_Region.Type)
    End Sub

    ''' <summary>
    ''' Enables the fields that apply to a type: the bar-code value only for BarCode, the AF active
    ''' box only for Focus, the other text boxes and the combo for Nothing, Face, Pet and BarCode.
    ''' Any other value disables everything.
    ''' </summary>
    Private Sub SetControlEnabled(region As MWGRegionType)
        Select Case region
            Case MWGRegionType.Nothing
                txtTitle.Enabled = True
                txtBarCodeValue.Enabled = False
                txtName.Enabled = True
                txtDescription.Enabled = True
                cmbType.Enabled = True
                chkAFActive.Enabled = False
            Case MWGRegionType.Face
                txtTitle.Enabled = True
                txtBarCodeValue.Enabled = False
                txtName.Enabled = True
                txtDescription.Enabled = True
                cmbType.Enabled = True
                chkAFActive.Enabled = False
            Case MWGRegionType.Pet
                txtTitle.Enabled = True
                txtBarCodeValue.Enabled = False
                txtName.Enabled = True
                txtDescription.Enabled = True
                cmbType.Enabled = True
                chkAFActive.Enabled = False
            Case MWGRegionType.Focus
                txtTitle.Enabled = False
                txtBarCodeValue.Enabled = False
                txtName.Enabled = False
                txtDescription.Enabled = False
                cmbType.Enabled = False
                chkAFActive.Enabled = True
            Case MWGRegionType.BarCode
                txtTitle.Enabled = True
                txtBarCodeValue.Enabled = True
                txtName.Enabled = True
                txtDescription.Enabled = True
                cmbType.Enabled = True
                chkAFActive.Enabled = False
            Case Else
                txtTitle.Enabled = False
                txtBarCodeValue.Enabled = False
                txtName.Enabled = False
                txtDescription.Enabled = False
                cmbType.Enabled = False
                chkAFActive.Enabled = False
        End Select
    End Sub

    ''' <summary>
    ''' Copies the controls into r and clears each text box's Dirty flag, so OnDeactivate does not
    ''' flag the same edits again. For index 4 the AF data is read, its Active and Preference both
    ''' set from the one checkbox, and assigned back through r.Data. With no selection (-1) r.Type
    ''' is left as it is. FireUpdateEvent with All is raised once, after every field is set.
    ''' </summary>
    Private Sub Update_MWGRegion(ByVal r As MWGRegion)
        r.Name = txtName.Text : txtName.Dirty = False
        r.Title = txtTitle.Text : txtTitle.Dirty = False
        r.Description = txtDescription.Text : txtDescription.Dirty = False
        r.BarCodeValue = txtBarCodeValue.Text : txtBarCodeValue.Dirty = False
        Select Case cmbType.SelectedIndex
            Case 0
                r.Type = MWGRegionType.Nothing
            Case 1
                r.Type = MWGRegionType.Face
            Case 2
                r.Type = MWGRegionType.Pet
            Case 3
                r.Type = MWGRegionType.BarCode
            Case 4
                r.Type = MWGRegionType.Focus
                Dim d As AFData = r.Data
                With d
                    .Active = chkAFActive.Checked
                    .Preference = chkAFActive.Checked
                    r.Data = d
                End With
        End Select
        r.FireUpdateEvent(RenraRia.Picture.XMP.MWGRegion.UpdateType.All)
    End Sub

#End Region

#Region "TextBox"

    ''' <summary>
    ''' An edit in any of the four text boxes marks the dialog dirty and adds the new non-empty text
    ''' to that box's own suggestion list, unless it is already there or begins with the
    ''' AutoComplete delimiter.
    ''' </summary>
    Private Sub MWG_TextBoxen_DataChanged(ByVal ctl As System.Windows.Forms.Control) Handles _
        txtName.DataChanged, txtTitle.DataChanged, txtDescription.DataChanged, txtBarCodeValue.DataChanged
        _Dirty = True
        Dim o As WPTextBox = DirectCast(ctl, WPTextBox)
        If o.TextLength > 0 Then
            Dim r As Integer = o.AutoCompleteCustomSource.IndexOf(o.Text)
            If r = -1 Then
                If Not o.Text.StartsWith(_AutoCompleteDelimiter) Then
                    o.AutoCompleteCustomSource.Add(o.Text)
                End If
            End If
        End If
        o = Nothing
    End Sub

    ''' <summary>
    ''' SelectionChangeCommitted is raised only for a choice made by the user, so setting
    ''' SelectedIndex in SetRegion does not mark the dialog dirty.
    ''' </summary>
    Private Sub cmbType_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles cmbType.SelectionChangeCommitted
        _Dirty = True
    End Sub

    ''' <summary>
    ''' Steps to the previous editable region and makes it current in both dialog and view. On tabs
    ''' 0 and 2 it walks the MWG figure items backwards from the one holding _Region, with
    ''' wraparound, skipping those whose parent figure is read-only; e.g. with three items and the
    ''' current at 0 it tries 2, then 1. On tab 1 it walks all figures of the view from the selected
    ''' one.
    ''' </summary>
    Private Sub btnPrev_Click(sender As Object, e As EventArgs) Handles btnPrev.Click
        Dim _figures As List(Of WPImage.FigureItem)
        Dim _elem As Integer
        Dim _last As Integer
        Select Case Me.TabControl.SelectedIndex
            Case 0, 2
                _figures = _ViewPicture.ImageView.GetFiguresByType(GetType(ViewPicture.MWGFigureItem), False)
                ' With one item or none there is nothing to step to.
                If _figures.Count <= 1 Then Exit Sub
                ' _elem stays -1 when _Region is not among the items; the first decrement then
                ' gives -2, which wraps to the last item.
                _elem = -1
                For i As Integer = 0 To _figures.Count - 1
                    Dim o As ViewPicture.MWGFigureItem = DirectCast(_figures(i), ViewPicture.MWGFigureItem)
                    If o IsNot Nothing Then
                        If o.Region Is _Region Then
                            _elem = i
                            Exit For
                        End If
                    End If
                Next
                _last = _elem
                Do
                    _elem -= 1
                    If _elem < 0 Then _elem = _figures.Count - 1
                Loop While DirectCast(_figures(_elem), ViewPicture.MWGFigureItem).ParentFigure.ReadOnly
                ' Landing back on the start means no other item is editable.
                If _elem = _last Then Exit Sub
                ' SetRegion saves pending edits into the old region before loading the new one,
                ' and selecting the parent figure moves the view's selection along.
                With DirectCast(_figures(_elem), ViewPicture.MWGFigureItem)
                    Me.SetRegion(.Region)
                    _ViewPicture.ImageView.SelectFigure(.ParentFigure, True)
                End With
                ' Focus returns to the text box entered last, so keyboard navigation keeps its
                ' field.
                If _LastActivatedTextBox IsNot Nothing Then
                    _LastActivatedTextBox.Focus()
                End If
            Case 1
                ' Tab 1: the walk stops at the first figure that is neither an MWGFigureItem nor
                ' read-only, starting next to the selected figure or, with none selected, at the
                ' last one.
                Dim _figs As List(Of WPImage.FigureItem) = _ViewPicture.ImageView.Figures
                If _figs.Count < 1 Then Exit Sub
                Dim _Fig As WPImage.FigureItem = _ViewPicture.ImageView.SelectedFigure
                _elem = _figs.IndexOf(_Fig)
                _last = _elem
                If _elem = -1 Then
                    _elem = _figs.Count - 1
                Else
                    _elem -= 1
                End If
                If _elem = -1 Then _elem = _figs.Count - 1
                Do
                    Dim _Figure As ViewPicture.MWGFigureItem = TryCast(_figs(_elem), ViewPicture.MWGFigureItem)
                    If _Figure Is Nothing AndAlso Not _figs(_elem).ReadOnly Then Exit Do
                    _elem -= 1
                    If _elem = -1 Then _elem = _figs.Count - 1
                Loop
                If _elem = _last Then Exit Sub

                ' A figure whose name starts with ITEM_IDENT belongs to a region, so that region
                ' is loaded as well; other figures are only selected.
                If _figs(_elem).Name.StartsWith(ITEM_IDENT) Then
                    Me.SetRegion(_ViewPicture._GetMWGFigure(_figs(_elem)).Region)
                End If

                _ViewPicture.ImageView.SelectFigure(_figs(_elem), True)
        End Select
    End Sub

    ''' <summary>
    ''' Forward version of btnPrev_Click. On tabs 0 and 2 a single item is enough: SetRegion runs
    ''' even when the walk returns to the start, saving and reloading the current region, and only
    ''' the selection is skipped then.
    ''' </summary>
    Private Sub btnNext_Click(sender As Object, e As EventArgs) Handles btnNext.Click
        Dim _figures As List(Of WPImage.FigureItem)
        Dim _elem As Integer
        Dim _last As Integer
        Select Case Me.TabControl.SelectedIndex
            Case 0, 2
                _figures = _ViewPicture.ImageView.GetFiguresByType(GetType(ViewPicture.MWGFigureItem), False)
                If _figures.Count < 1 Then Exit Sub
                _elem = -1
                For i As Integer = 0 To _figures.Count - 1
                    Dim o As ViewPicture.MWGFigureItem = DirectCast(_figures(i), ViewPicture.MWGFigureItem)
                    If o IsNot Nothing Then
                        If o.Region Is _Region Then
                            _elem = i
                            Exit For
                        End If
                    End If
                Next
                _last = _elem
                Do
                    _elem += 1
                    If _elem >= _figures.Count Then _elem = 0
                Loop While DirectCast(_figures(_elem), ViewPicture.MWGFigureItem).ParentFigure.ReadOnly
                With DirectCast(_figures(_elem), ViewPicture.MWGFigureItem)
                    Me.SetRegion(.Region)
                    If _elem <> _last Then _ViewPicture.ImageView.SelectFigure(.ParentFigure, True)
                End With
                If _LastActivatedTextBox IsNot Nothing Then
                    _LastActivatedTextBox.Focus()
                End If
            ' Tab 1: same walk as in btnPrev_Click, forward; with no figure selected it starts at
            ' the first one.
            Case 1
                Dim _figs As List(Of WPImage.FigureItem) = _ViewPicture.ImageView.Figures
                If _figs.Count < 1 Then Exit Sub
                Dim _Fig As WPImage.FigureItem = _ViewPicture.ImageView.SelectedFigure
                _elem = _figs.IndexOf(_Fig)
                _last = _elem
                If _elem = -1 Then
                    _elem = 0
                Else
                    _elem += 1
                End If
                If _elem >= _figs.Count Then _elem = 0
                Do
                    Dim _Figure As ViewPicture.MWGFigureItem = TryCast(_figs(_elem), ViewPicture.MWGFigureItem)
                    If _Figure Is Nothing AndAlso Not _figs(_elem).ReadOnly Then Exit Do
                    _elem += 1
                    If _elem >= _figs.Count Then _elem = 0
                Loop

                If _figs(_elem).Name.StartsWith(ITEM_IDENT) Then
                    Me.SetRegion(_ViewPicture._GetMWGFigure(_figs(_elem)).Region)
                End If

                ' The view's selection changes only when a different figure was found.
                If _elem <> _last Then _ViewPicture.ImageView.SelectFigure(_figs(_elem), True)
        End Select
    End Sub

    ''' <summary>
    ''' Remembers the last text box entered so Prev and Next can give focus back to it.
    ''' </summary>
    Private Sub TextBoxen_Enter(sender As Object, e As EventArgs) Handles _
        txtName.Enter, txtTitle.Enter, txtDescription.Enter, txtBarCodeValue.Enter
        _LastActivatedTextBox = DirectCast(sender, WPTextBox)
    End Sub

#Region " ALT + Key : Navigator "

    ''' <summary>
    ''' Alt+Left and Alt+Right press the navigation buttons from any of the four text boxes;
    ''' MWG_TextBoxen_KeyDown_AutoComplete handles the same KeyDown events as well.
    ''' </summary>
    Private Sub MWG_TextBoxen_KeyDown_Alt_Navigator(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _
        txtName.KeyDown, txtTitle.KeyDown, txtDescription.KeyDown, txtBarCodeValue.KeyDown
        Select Case e.KeyData
            Case Keys.Alt Or Keys.Left
                btnPrev.PerformClick()
            Case Keys.Alt Or Keys.Right
                btnNext.PerformClick()
        End Select
    End Sub

#End Region

#End Region

#Region "AutoComplete"

    ''' <summary>
    ''' Set only by the figure-mode constructor, like _FigureItem below.
    ''' </summary>
    Private WithEvents _ImageView As WPImage
    Private _FigureItem As WPImage.FigureItem
    Protected _LastActivatedTextBox As WPTextBox

    ''' <summary>
    ''' Enter, when no completion is active, is swallowed, runs LeaveAction on the box and moves to
    ''' the next region, so names can be typed region after region. Ctrl+Space starts text
    ''' completion for the box when one is available and not yet active, and the key is consumed in
    ''' either case.
    ''' </summary>
    Private Sub MWG_TextBoxen_KeyDown_AutoComplete(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _
        txtName.KeyDown, txtTitle.KeyDown, txtBarCodeValue.KeyDown, txtDescription.KeyDown
        Select Case e.KeyData
            Case Keys.Return
                If _AutoComplete Is Nothing OrElse Not _AutoComplete.Active Then
                    e.SuppressKeyPress = True
                    DirectCast(sender, WPTextBox).LeaveAction()
                    btnNext.PerformClick()
                End If
            Case Keys.Control Or Keys.Space
                If _AutoComplete IsNot Nothing AndAlso Not _AutoComplete.Active Then
                    _AutoComplete.AutoText(DirectCast(sender, WPTextBox))
                End If
                e.Handled = True
                e.SuppressKeyPress = True
        End Select
    End Sub

    ''' <summary>
    ''' Typing the delimiter starts a completion session for the box unless one is already active;
    ''' the character itself is not suppressed.
    ''' </summary>
    Private Sub MWG_TextBoxen_KeyPress_AutoComplete(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _
        txtName.KeyPress, txtTitle.KeyPress, txtBarCodeValue.KeyPress, txtDescription.KeyPress
        Select Case e.KeyChar
            Case _AutoCompleteDelimiter
                If _AutoComplete IsNot Nothing Then
                    If Not _AutoComplete.Active Then
                        _AutoComplete.Start(Me, DirectCast(sender, WPTextBox), True)
                    End If
                End If
        End Select
    End Sub

#End Region

#Region "Coordinates"

    ''' <summary>
    ''' Raised with the four boxes converted to whole pixels when the user changes one of them; it
    ''' is public, so handlers outside this class can receive it too.
    ''' </summary>
    Public Event CoordinateChanged(ByVal NewCoordinates As Rectangle)

    ''' <summary>
    '''	Kontrollen aktualisieren
    ''' </summary>
    Public Sub CoordinateChange(ByVal f As WPImage.FigureItem)
        ' Refreshes the boxes for a figure, after syncing the origin radio buttons with the view.
        ' It does nothing while the guard is raised, so calls made during the dialog's own
        ' coordinate updates are ignored.
        If _CoordinateChangeIntern Then Exit Sub
        CreateOriginChange(_ViewPicture.ImageView.OriginPosition)
        'Werte zuweisen
        Try
            _CoordinateChangeIntern = True
            ' No figure: the boxes are zeroed and disabled.
            If f Is Nothing Then
                Me.numX.Value = Decimal.Zero
                Me.numY.Value = Decimal.Zero
                Me.numWidth.Value = Decimal.Zero
                Me.numHeight.Value = Decimal.Zero
                Me.numX.Enabled = False
                Me.numY.Enabled = False
                Me.numWidth.Enabled = False
                Me.numHeight.Enabled = False
            Else
                ' An MWG item shows the origin and size of its parent figure, not its own.
                If TypeOf f Is ViewPicture.MWGFigureItem = True Then
                    Me.numX.Enabled = True
                    Me.numY.Enabled = True
                    Me.numWidth.Enabled = True
                    Me.numHeight.Enabled = True
                    With DirectCast(f, ViewPicture.MWGFigureItem)
                        Me.numX.Value = .ParentFigure.Origin.X
                        Me.numY.Value = .ParentFigure.Origin.Y
                        Me.numWidth.Value = .ParentFigure.Dimensions.Width
                        Me.numHeight.Value = .ParentFigure.Dimensions.Height
                    End With
                Else
                    Me.numX.Enabled = True
                    Me.numY.Enabled = True
                    Me.numWidth.Enabled = True
                    Me.numHeight.Enabled = True
                    Me.numX.Value = f.Origin.X
                    Me.numY.Value = f.Origin.Y
                    Me.numWidth.Value = f.Dimensions.Width
                    Me.numHeight.Value = f.Dimensions.Height
                End If
            End If
        Finally
            _CoordinateChangeIntern = False
        End Try
    End Sub

    ''' <summary>
    ''' Guard shared by the constructors, CoordinateChange, CreateOriginChange, the coordinate
    ''' handler and the value and radio handlers; while True, control events caused by code exit
    ''' early.
    ''' </summary>
    Private _CoordinateChangeIntern As Boolean = False

    ''' <summary>
    ''' Radio-Buttons
    ''' </summary>
    Private Sub CreateOriginChange(ByVal Origin As ContentAlignment)
        ' Checks the radio button matching the view's origin alignment under the guard, so
        ' radOA_CheckedChanged does not write the origin back. The guard is False afterwards
        ' whatever it was before.
        _CoordinateChangeIntern = True
        Select Case Origin
            Case ContentAlignment.TopLeft
                radOL.Checked = True
            Case ContentAlignment.TopCenter
                radOM.Checked = True
            Case ContentAlignment.TopRight
                radOR.Checked = True
            Case ContentAlignment.MiddleLeft
                RadML.Checked = True
            Case ContentAlignment.MiddleCenter
                radMM.Checked = True
            Case ContentAlignment.MiddleRight
                radMR.Checked = True
            Case ContentAlignment.BottomLeft
                radUL.Checked = True
            Case ContentAlignment.BottomCenter
                radUM.Checked = True
            Case ContentAlignment.BottomRight
                radUR.Checked = True
        End Select
        _CoordinateChangeIntern = False
    End Sub

    ''' <summary>
    ''' Selects the integer digits of the box text on entry so typing replaces the number; e.g.
    ''' 123.4 rounds to 123, three characters, so the first three are selected. Any exception, such
    ''' as a value too large for Integer, is ignored.
    ''' </summary>
    Private Sub btnNumSelectText_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        numX.Enter, numY.Enter, numWidth.Enter, numHeight.Enter
        Dim o As NumericUpDown = DirectCast(sender, NumericUpDown)
        Try
            o.Select(0, System.Convert.ToInt32(o.Value).ToString.Length)
        Catch
        End Try
        o = Nothing
    End Sub

    ''' <summary>
    ''' A user edit raises CoordinateChanged with all four values converted to Integer, which rounds
    ''' halves to even: 10.6 gives 11, 2.5 gives 2. The guard is held during the event so boxes
    ''' updated by its handlers do not raise it again.
    ''' </summary>
    Private Sub numX_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        numX.ValueChanged, numY.ValueChanged, numWidth.ValueChanged, numHeight.ValueChanged
        If _CoordinateChangeIntern Then Exit Sub
        Try
            _CoordinateChangeIntern = True
            RaiseEvent CoordinateChanged(New Rectangle(
                                         System.Convert.ToInt32(Me.numX.Value),
                                         System.Convert.ToInt32(Me.numY.Value),
                                         System.Convert.ToInt32(Me.numWidth.Value),
                                         System.Convert.ToInt32(Me.numHeight.Value)
                                         ))
        Finally
            _CoordinateChangeIntern = False
        End Try
    End Sub

    ''' <summary>
    ''' Select Case True picks the first checked button, so the same origin results whether the
    ''' event came from the button being checked or from the one being unchecked. The view's origin
    ''' is set, then the boxes are refreshed for the selected figure.
    ''' </summary>
    Private Sub radOA_CheckedChanged(sender As Object, e As EventArgs) Handles _
        radOL.CheckedChanged, radOM.CheckedChanged, radOR.CheckedChanged,
        RadML.CheckedChanged, radMM.CheckedChanged, radMR.CheckedChanged,
        radUL.CheckedChanged, radUM.CheckedChanged, radUR.CheckedChanged
        If _CoordinateChangeIntern Then Exit Sub
        'Nur Checked = True auswerten
        Dim b As Boolean = True
        Select Case b
            Case radOL.Checked
                _ViewPicture.ImageView.OriginPosition = ContentAlignment.TopLeft
            Case radOM.Checked
                _ViewPicture.ImageView.OriginPosition = ContentAlignment.TopCenter
            Case radOR.Checked
                _ViewPicture.ImageView.OriginPosition = ContentAlignment.TopRight
            Case RadML.Checked
                _ViewPicture.ImageView.OriginPosition = ContentAlignment.MiddleLeft
            Case radMM.Checked
                _ViewPicture.ImageView.OriginPosition = ContentAlignment.MiddleCenter
            Case radMR.Checked
                _ViewPicture.ImageView.OriginPosition = ContentAlignment.MiddleRight
            Case radUL.Checked
                _ViewPicture.ImageView.OriginPosition = ContentAlignment.BottomLeft
            Case radUM.Checked
                _ViewPicture.ImageView.OriginPosition = ContentAlignment.BottomCenter
            Case radUR.Checked
                _ViewPicture.ImageView.OriginPosition = ContentAlignment.BottomRight
        End Select
        Dim f As WPImage.FigureItem = _ViewPicture.ImageView.SelectedFigure()
        If f IsNot Nothing Then CoordinateChange(f)
    End Sub

#End Region

#Region "AutoFocus"

    ''' <summary>
    ''' The checkbox is a lock, so its state is stored inverted as MWG_AFFieldsEditable; in figure
    ''' mode there is no view and nothing happens.
    ''' </summary>
    Private Sub chkAFFieldLock_CheckedChanged(sender As Object, e As EventArgs) Handles chkAFFieldLock.CheckedChanged
        If _ViewPicture IsNot Nothing Then
            _ViewPicture.MWG_AFFieldsEditable = Not Me.chkAFFieldLock.Checked
        End If
    End Sub

    ''' <summary>
    ''' Click, unlike CheckedChanged, is not raised when SetRegion sets Checked, so loading a region
    ''' does not mark the dialog dirty.
    ''' </summary>
    Private Sub chkAFActive_Click(sender As Object, e As EventArgs) Handles chkAFActive.Click
        _Dirty = True
    End Sub

    ''' <summary>
    ''' Drawing a new AF field is left to the picture view.
    ''' </summary>
    Private Sub btnAFFieldAdd_Click(sender As Object, e As EventArgs) Handles btnAFFieldAdd.Click
        _ViewPicture.DrawAFField()
    End Sub

#End Region

End Class
