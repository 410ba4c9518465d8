Imports System.ComponentModel
Imports System.Security
Imports System.Threading
Imports RenraRia.ContextMenu
Imports RenraRia.Dialog
Imports RenraRia.Dialog.DialogBase
Imports RenraRia.Initialization
Imports RenraRia.INI
Imports RenraRia.Picture
Imports RenraRia.Utilities
Imports RenraRia.Utilities.DataGridView
Imports RenraRia.Win32.User
Imports RenraRia.Localization

Partial Public Class PictureInfo
    Inherits System.Windows.Forms.UserControl
    Implements Initable, ILocalizationResource

#Region "Controls"
    Private WithEvents staFileName As System.Windows.Forms.TextBox
#End Region

#Region "Declarations"

    ''' <summary>
    ''' The saved selection of each grid starts as an empty index array and Point.Empty, so nothing
    ''' counts as selected until a value is stored.
    ''' </summary>
    Private _LeftSelectedIndex() As Integer = New Integer() {}
    Private _LeftCurrentCell As Point = Point.Empty
    Private _RightSelectedIndex() As Integer = New Integer() {}
    Private _RightCurrentCell As Point = Point.Empty
    ''' <summary>
    ''' Stays Nothing until a form is assigned; because it is declared WithEvents, handlers for that
    ''' form's events attach only from then on.
    ''' </summary>
    Private WithEvents _Form As System.Windows.Forms.Form = Nothing
    Private _XMPOnly As Boolean = False
    Private WithEvents _staDPIContextMenu As System.Windows.Forms.ContextMenuStrip

    'localization
    Private Shared ReadOnly _ResourceClassName As String = ""
    ''' <summary>
    ''' Filled once, when the class is first used, from LocResource(); this file reads the entries
    ''' at indices 5 to 23 as the default view texts.
    ''' </summary>
    Private Shared _Resources() As String = LocResource()

    ' to gain access to the grid
    Protected _AttachMouseWheelRedirector As Boolean = False

    ' to support full row click
    Protected _ToggleFullRowClick As Boolean = False
    ' to support hot tracking
    Protected _HotTracking As Boolean = True

    ''' <summary>
    ''' Rectangle.Empty marks that no bounds have been recorded yet.
    ''' </summary>
    Private _LastBounds As Rectangle = Rectangle.Empty

    ' to support key press on focus lost
    Private _FocusForm As Boolean = True
    ''' <summary>
    ''' The focus flags start with the form focused and neither grid focused.
    ''' </summary>
    Private _FocusLeftGrid As Boolean = False
    Private _FocusRightGrid As Boolean = False

    ' left grid
    Private _CurrentLeftRow As Integer = -1
    ''' <summary>
    ''' -1 means no row is current or under the mouse in that grid.
    ''' </summary>
    Private _MouseLeftRow As Integer = -1

    ' right grid
    Private _CurrentRightRow As Integer = -1
    Private _MouseRightRow As Integer = -1

    ' variable to pass active datagridview to the ExifDetailGrid datagridview

    ' DateTimeOriginal changed
    Private _DateTimeOriginalDirty As Boolean = False

    ' event firing
    Private _DPIIntern As Boolean = False
    ''' <summary>
    ''' _DPIIntern is True only while the constructor clears staDPI.Text, so that change can be told
    ''' apart from a user edit; _DPIDirty turns True on the first DPI menu choice, which is also
    ''' when staDPI turns bold.
    ''' </summary>
    Private _DPIDirty As Boolean = False

    ' flash changed
    Private _FlashDirty As Boolean = False

#End Region

#Region "Constructor"

    ''' <summary>
    ''' The steps run in a fixed order: controls first, then cleared texts and status bar images,
    ''' then the DPI menu, then the tag definitions, and finally the view file and grids, which need
    ''' _ExifTranslate to exist.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        HelpProvider.HelpNamespace = AppFunctions.HelpProvider()

        ' All file and size fields start empty, so nothing from a previous picture or from the
        ' designer is shown before a picture is set.
        staFileName.Text = ""
        staFilePath.Text = ""
        staFileSize.Text = ""
        staFileTime.Text = ""
        staSize.Text = ""
        staPrintSize.Text = ""
        ' The DPI text is cleared between raising and lowering _DPIIntern, so this clearing is
        ' treated as internal and not as a DPI change.
        _DPIIntern = True
        staDPI.Text = ""
        _DPIIntern = False
        ClearExifFields()

        ' A coloured bar image is generated for each toolbar and status label; for example,
        ' staExif gets a yellow bar and staIPTC a deep sky blue one.
        Routinen.Graphics.GenerateBackgroundImageBarOS(ToolStripLeft, Color.White)
        Routinen.Graphics.GenerateBackgroundImageBarOS(ToolStripRight, Color.White)
        Routinen.Graphics.GenerateBackgroundImageBarOS(staExif, Color.Yellow)
        Routinen.Graphics.GenerateBackgroundImageBarOS(staIPTC, Color.DeepSkyBlue)
        ' The Exif and IPTC bars are kept in fields and then removed from the labels;
        ' staExif_Click only acts while staExif has no background image, so this clearing lets it
        ' respond.
        _ExifPicture = staExif.BackgroundImage
        _IPTCPicture = staIPTC.BackgroundImage
        staExif.BackgroundImage = Nothing
        staIPTC.BackgroundImage = Nothing

        ' The DPI menu reuses the strip of an EditContextMenu and puts three items and a separator
        ' at positions 0 to 3, above the items the strip already has.
        _staDPI_ContextMenu = New EditContextMenu(Nothing)
        _staDPIContextMenu = _staDPI_ContextMenu.ContextMenuStrip
        _staDPIContextMenu.Items.Insert(0, New ToolStripMenuItem With {.Text = "@œȤ͈", .Name = "GŒɈ"})
        _staDPIContextMenu.Items.Insert(1, New ToolStripMenuItem With {.Text = "AŔȥ́ь", .Name = "@œɁ͌"})
        _staDPIContextMenu.Items.Insert(2, New ToolStripMenuItem With {.Text = "WťɷͫѮ", .Name = "WťɷͫѮ"})
        _staDPIContextMenu.Items.Insert(3, New ToolStripSeparator())
        staDPI.ContextMenuStrip = _staDPIContextMenu

        ' The tag translator is built from the definition file before the view file is loaded,
        ' because both detail grids are constructed with it.
        Dim definitions As INI.File = AppFunctions.DefinitionFile()
        _ExifTranslate = New ExifTranslateTags(definitions)

        Dim viewFile As String = AppFunctions.PropertyPath() & ""
        ' The worker thread copies the application culture, so resource strings and formatting
        ' match the UI thread; Join blocks until it finishes, so the constructor still returns
        ' only after loading is complete.
        Dim loader As New Thread(New ParameterizedThreadStart(AddressOf LoadViewFile))
        loader.CurrentCulture = My.Application.Culture
        loader.Priority = ThreadPriority.Highest
        loader.Start(viewFile)
        loader.Join() ' the grids, filters and sequences are there before the caller sets a property or a picture
    End Sub

    ''' <summary>
    ''' Runs on the loader thread, after _ExifTranslate is set and while the constructor waits in
    ''' Join.
    ''' </summary>
    Private Sub LoadViewFile(ByVal state As Object)
        Dim viewFile As String = CStr(state)

        ' When no file exists yet, an empty one is created and saved first, so the FileBase
        ' constructor below always opens an existing file.
        If Not System.IO.File.Exists(viewFile) Then
            _ViewINI = New INI.FileBase()
            _ViewINI.Create(viewFile)
            _ViewINI.Save(False)
            _ViewINI = Nothing
        End If

        _ViewINI = New INI.FileBase(viewFile)

        ' The default section is written only when it is missing, so entries a user already has in
        ' the file are kept as they are.
        If Not _ViewINI.SectionExists("") Then
            _ViewINI.SectionAdd("", True)
            With _ViewINI.Item("", True)
                .Key("") = ""
                .Key("") = _Resources(5)
                .Key("") = ""
                .Key("") = "BŶɦͧѯ"
                .Key("") = "Mŷɧͬ"
                .Key("") = _Resources(6)
                .Key("") = ""
                .Key("") = "Mŷɧͬ"
                .Key("") = _Resources(7)
                .Key("") = ""
                .Key("") = "Mŷɧͬ"
                .Key("") = _Resources(8)
                .Key("") = ""
                .Key("") = "Mŷɧͬ"
                .Key("") = _Resources(9)
                .Key("") = ""
                .Key("") = ""
                .Key("") = _Resources(10)
                .Key("") = ""
                .Key("") = ""
                .Key("") = "Mŷɧͬ"
                .Key("") = _Resources(11)
                .Key("") = ""
                .Key("") = "Mŷɧͬ"
                .Key("") = _Resources(12)
                .Key("") = ""
                .Key("") = "Mŷɧͬ"
                .Key("") = _Resources(13)
                .Key("") = ""
                .Key("") = "Mŷɧͬ"
                .Key("") = _Resources(14)
                .Key("") = ""
                .Key("") = "Mŷɧͬ"
                .Key("") = _Resources(15)
                .Key("") = ""
                .Key("") = "Mŷɧͬ"
                .Key("") = _Resources(16)
                .Key("") = ""
            End With
        End If

        If Not _ViewINI.SectionExists("") Then
            _ViewINI.SectionAdd("", True)
            With _ViewINI.Item("", True)
                .Key("") = ""
                .Key("") = _Resources(17)
                .Key("") = ""
                .Key("") = "GŨɢ͡Ѫ"
                .Key("") = "Mŷɧͬ"
                .Key("") = _Resources(18)
                .Key("") = ""
                .Key("") = "Mŷɧͬ"
                .Key("") = _Resources(19)
                .Key("") = ""
                .Key("") = "Mŷɧͬ"
                .Key("") = _Resources(20)
                .Key("") = ""
                .Key("") = "Mŷɧͬ"
                .Key("") = _Resources(21)
                .Key("") = ""
                .Key("") = "Mŷɧͬ"
                .Key("") = _Resources(22)
                .Key("") = ""
                .Key("") = "Mŷɧͬ"
                .Key("") = _Resources(23)
                .Key("") = ""
            End With
        End If

        ' Both detail grids share one translator and take the current hot tracking and full row
        ' click settings; changing those fields later does not affect grids that are already
        ' built.
        _ExifGrid = New ExifDetailGrid("", grdExif, _ExifTranslate, False)
        _IPTCGrid = New ExifDetailGrid("", grdIPTC, _ExifTranslate, False)
        _ExifGrid.HotTracking = _HotTracking
        _IPTCGrid.HotTracking = _HotTracking
        _ExifGrid.ToggleFullRowClick = _ToggleFullRowClick
        _IPTCGrid.ToggleFullRowClick = _ToggleFullRowClick

        ' Each list grid is built from its own section of the view file, which was added above if
        ' it was missing.
        CreateGrid(grdLeft, _ViewINI.Item("", True))
        CreateGrid(grdRight, _ViewINI.Item("", True))

        ' The escape sequences are read before saving, and the save writes any default sections
        ' added above to disk.
        _EscapeSequences = ReadSequences()
        _ViewINI.Save(False)

        ' The filters are created last, after both grids have their columns and rows.
        _LeftFilter = New GridFilter(grdLeft)
        _RightFilter = New GridFilter(grdRight)
    End Sub

#End Region

#Region "Filter"

    ''' <summary>
    ''' Acts only when disposing is True; each filter is set to Nothing after Dispose, so a second
    ''' call finds nothing left to dispose.
    ''' </summary>
    Protected Sub DisposeFilters(ByVal disposing As Boolean)
        Select Case disposing
            Case True
                If _LeftFilter IsNot Nothing Then
                    _LeftFilter.Dispose()
                    _LeftFilter = Nothing
                End If
                If _RightFilter IsNot Nothing Then
                    _RightFilter.Dispose()
                    _RightFilter = Nothing
                End If
        End Select
    End Sub

#End Region

End Class
