Option Strict On

Imports ResizeMethod = System.Drawing.Drawing2D.InterpolationMode

Partial Public Class ViewPicture
    Inherits System.Windows.Forms.Form
    Implements RenraRia.Localization.ILocalizationResource

#Region "Constructor"
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        HelpProvider.HelpNamespace = AppFunctions.HelpProvider
        CreateMarkPen()
        InitRenderQuality()
        AddHandler RenraRia.MessageBox.Message.MessageShow, AddressOf Event_MessageShow
        _INIProperty = AppFunctions.PropertyFile()
        AddHandle()
    End Sub

    Public Sub New(ByVal ConfigFile As INI.FileBase)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        HelpProvider.HelpNamespace = AppFunctions.HelpProvider
        InitRenderQuality()
        If ConfigFile IsNot Nothing Then
            mv_WinProperty = New RenraRia.Initialization.InitClasses(Me, ConfigFile, "", Nothing)
            mv_WinProperty.Add(mnuViewSelection)
            mv_WinProperty.Add(mnuViewActiveAFFields)
            mv_WinProperty.Add(mnuViewSubjectArea)
            mv_WinProperty.Add(mnuViewAFFields)
            mv_WinProperty.Add(mnuViewFaceDetect)
            mv_WinProperty.Add(mnuViewMWGAFFields)
            mv_WinProperty.Add(mnuViewMWGActiveAFFields)
            mv_WinProperty.Add(mnuViewMWGFaceFields)
            mv_WinProperty.Add(mnuViewMWGPetFields)
            mv_WinProperty.Add(mnuViewMWGBarCodeFields)
            mv_WinProperty.Add(tsmCircleSelection)
            mv_WinProperty.Add(tsmRectSelection)
            mv_WinProperty.Add(tsbTopMost)
            ' Property added: ScaleQuality
            mv_WinProperty.Add(tscRenderQuality, 0)
            mv_WinProperty.Add(tsmHighlightingSelectedFigure)
            mv_WinProperty.Add(tscHighLightingValue, 4)
            mv_WinProperty.Load()
            'Set ScaleQuality after Load
            ImageView.ScaleQuality = CType(tscRenderQuality.SelectedItem, ResizeMethod)
            With mv_WinProperty.PropertySection
                ImageView.WorkPenWidth = CSng(.KeyExt(_PenWidthKey, CDbl(10)))
                ImageView.WorkFontSize = CSng(.KeyExt(_FontSizeKey, CDbl(80)))
                ImageView.WorkFont = .KeyExt(_FontKey, CStr(""))
            End With
        End If
        _Title = Me.Text
        CreateMarkPen()
        AddHandler RenraRia.MessageBox.Message.MessageShow, AddressOf Event_MessageShow
        _INIProperty = AppFunctions.PropertyFile()
        AddHandle()
    End Sub

    ''' <summary>
    ''' Verbindet die Menüs und Schaltflächen, deren Methoden keine Handles-Klausel tragen.
    ''' </summary>
    Private Sub AddHandle()
        AddHandler tsmRectSelection.Click, AddressOf tsmSelectionRect_Click
        AddHandler tsmCircleSelection.Click, AddressOf tsmSelectionCriculo_Click
        AddHandler tsmAddExifSubjectArea.Click, AddressOf tsmSelectionTipoClick
        AddHandler tsmAddMWGFace.Click, AddressOf tsmAddMWGFace_Click
        AddHandler tsmAddMWGPet.Click, AddressOf tsmAddMWGPet_Click
        AddHandler tsmAddMWGBarcode.Click, AddressOf tsmAddMWGBarcode_Click
        AddHandler btnSaveSpecial.ButtonClick, AddressOf btnSaveSpecial_ButtonClick
        AddHandler mnuSaveViewPicture.Click, AddressOf EditSave
        AddHandler mnuSaveViewPictureWithAreas.Click, AddressOf FilePrcImage
        AddHandler mnuSaveSelectedAreaAsPicture.Click, AddressOf ViewMWGFaceFieldsToolStripExport
        AddHandler mnuSaveAllFacesAsPicture.Click, AddressOf ViewMWGFaceFieldsToolStripExptAndDeleteAll
        AddHandler mnuSaveAllPetAreasAsPicture.Click, AddressOf ViewMWGPetFieldsToolStripeExptAndDeleteAll
        AddHandler mnuCopyPicture.Click, AddressOf Event_Click_mnuCopyPicture
        AddHandler mnuCopyFigures.Click, AddressOf tsbCopyCircle
        AddHandler mnuCopySelectedAreas.Click, AddressOf tsbCopyCircleInRegion
        AddHandler mnuCopyFacialAreas.Click, AddressOf tsbCopyPersonDisplayName_Click
        AddHandler mnuCopyPetAreas.Click, AddressOf tsbCopyPetOrAnimal_Click
        AddHandler ctsmStartDialog.Click, AddressOf SelectionDialogFromContextMenu
        AddHandler ctsmDeleteSelection.Click, AddressOf cmnuDeleteSelection_Click
        AddHandler ctsmSaveSelection2ImageFile.Click, AddressOf mnuSelectionAsPicture_Click
        AddHandler ctsmSaveSelectionImage2Clipboard.Click, AddressOf mnuCopyAsPicture_Click
        AddHandler tsmSelectionDialog.Click, AddressOf ShowRegionDialog
        AddHandler tslSelection.MouseUp, AddressOf tslSelection_MouseClick
        AddHandler mnuViewSelection.CheckedChanged, AddressOf mnuViewSelection_CheckedChanged
        AddHandler tscHighLightingValue.SelectedIndexChanged, AddressOf tscHighLightingValue_SelectedIndexChanged
        AddHandler tsmViewAllFiguresInfo.CheckedChanged, AddressOf tsmViewAllFiguresInfo_CheckedChanged
        AddHandler InFensterEinpassenToolStripMenuItem.Click, AddressOf tsmMenuZoomReset_Click
        AddHandler Zoom1.Click, AddressOf tsmMenuZoom_Click
        AddHandler Zoom2.Click, AddressOf tsmMenuZoom_Click
        AddHandler Zoom3.Click, AddressOf tsmMenuZoom_Click
        AddHandler Zoom4.Click, AddressOf tsmMenuZoom_Click
        AddHandler Zoom5.Click, AddressOf tsmMenuZoom_Click
        AddHandler DropDownZoom.DropDownOpening, AddressOf tsmMenuZoom_DropDownOpening
        AddHandler tscRenderQuality.SelectedIndexChanged, AddressOf RenderQualityChanged
        AddHandler tsbTopMost.Click, AddressOf ShowModalToggle
    End Sub

    Private Sub InitRenderQuality()
        'init of render quality and tooltips
        tscRenderQuality.Items.Add(System.Drawing.Drawing2D.InterpolationMode.NearestNeighbor)
        tscRenderQuality.Items.Add(System.Drawing.Drawing2D.InterpolationMode.Bilinear)
        tscRenderQuality.Items.Add(System.Drawing.Drawing2D.InterpolationMode.Bicubic)
        tscRenderQuality.Items.Add(System.Drawing.Drawing2D.InterpolationMode.HighQualityBilinear)
        tscRenderQuality.Items.Add(System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic)
        tscRenderQuality.SelectedItem = System.Drawing.Drawing2D.InterpolationMode.NearestNeighbor
    End Sub
#End Region

    ''' <summary> reset all pen, brushes and Colors</summary>
    ''' <remarks> reset all pen, brushes and Colors</remarks>
    Public Sub CreateMarkPen()
        _MarkBrush = New SolidBrush(_MarkColor)
        _MarkPen = New Pen(_MarkColor, 3) With {.DashPattern = New Single() {4.0F, 2.5F}}
        _AFGoodPen = New Pen(New Drawing2D.HatchBrush(System.Drawing.Drawing2D.HatchStyle.LargeCheckerBoard, Color.LightGreen, Color.Black), 2)
        _AFBadPen = New Pen(New Drawing2D.HatchBrush(System.Drawing.Drawing2D.HatchStyle.LargeCheckerBoard, Color.Orange, Color.Black), 2)

        _AFPreDefinedGoodPen = New Pen(New Drawing2D.HatchBrush(System.Drawing.Drawing2D.HatchStyle.LargeCheckerBoard, Color.LightGreen, Color.White), 2)
        _AFPreDefinedBadPen = New Pen(New Drawing2D.HatchBrush(System.Drawing.Drawing2D.HatchStyle.LargeCheckerBoard, Color.Red, Color.Orange), 2)

        _FacePen = New Pen(New Drawing2D.HatchBrush(System.Drawing.Drawing2D.HatchStyle.LargeCheckerBoard, Color.LightCyan, Color.Blue), 2)
        _PetPenMWG = New Pen(New Drawing2D.HatchBrush(System.Drawing.Drawing2D.HatchStyle.DottedDiamond, Color.Orange, Color.Brown), 2)
        _FacePenMWG = New Pen(New Drawing2D.HatchBrush(System.Drawing.Drawing2D.HatchStyle.DottedDiamond, Color.Cyan, Color.DarkCyan), 2)
        _BarCodePen = New Pen(New Drawing2D.HatchBrush(System.Drawing.Drawing2D.HatchStyle.DottedDiamond, Color.Goldenrod, Color.Yellow), 2)
        _RegionPenMWG = New Pen(New Drawing2D.HatchBrush(System.Drawing.Drawing2D.HatchStyle.DottedDiamond, _MarkColor, Color.DarkRed), 2)
    End Sub

#Region "Localization Resource"

    ''' <summary>Get the resource names (only GUI items) and values with given culture name</summary>
    ''' <param name="culture">name of the language culture, empty string = "en"</param>
    ''' <param name="CultureName">[out] name of the real returned culture</param>
    ''' <returns>Array of resource values</returns>
    Public Shared Shadows Function GetLocalResources(ByVal culture As String, ByRef CultureName As String) As String()
        Select Case If(culture.Length > 2, culture.Substring(0, 2), culture)
            Case "de"
                CultureName = "de"
                Return New String() {"Schließen", _
                     "Kontext Menü Navigation", _
                     "das erste", _
                     "vorheriges", _
                     "nächstes", _
                     "das letzte", _
                     "^StrgL", _
                     "Form Suchen", _
                     "", _
                     "", _
                     "", _
                     "", _
                     "", _
                     "", _
                     "", _
                     "", _
                     "", _
                     "", _
                     ""}
            Case Else
                CultureName = ""
                Return New String() {"Close", _
                     "Context Menu Navigation", _
                     "the first", _
                     "the previous", _
                     "the next", _
                     "the last", _
                     "^ctrlL", _
                     "Form search", _
                     "", _
                     "", _
                     "", _
                     "", _
                     "", _
                     "", _
                     "", _
                     "", _
                     "", _
                     "", _
                     ""}
        End Select
    End Function

    ''' <summary>Returns all resource names</summary>
    ''' <returns>The names as string array</returns>
    Public Shared Shadows Function ResourceNames() As String()
        Return [Enum].GetNames(GetType(ResourceIndex))
    End Function

    ''' <summary>Load the resource texts into an array, the resource names = index</summary>
    ''' <returns>Array of the texts</returns>
    Private Shared Function LoadResource() As String()
        _LocalizationBase = RenraRia.Localization.LocalizationBase.LanguageResource

        Dim LangID As String = My.Application.Culture.Name
        If _LocalizationBase IsNot Nothing Then
            Dim Section As INI.Section
            Section = _LocalizationBase.LoadResourceDataSection(LangID, _ResourceClassName)
            If Section IsNot Nothing Then
                _CurrentCultureName = LangID
                Return RenraRia.Localization.LanguageResourceBase.LoadLocalizationFromSection(Section, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(LangID, Nothing))
            End If
        End If
        'Get the current (first available) resources
        Return GetLocalResources(LangID, _CurrentCultureName)
    End Function

    ' ::Implementation: ILocalizationResource::

    ''' <summary>Returns the name of the resource class</summary>
    ''' <returns>The name as string</returns>
    Private Function GetResourceClassName() As String Implements RenraRia.Localization.ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    ''' <summary>Returns the name of all founded cultures are supported by this resources (Not Embedded - only the locale is returned!)</summary>
    ''' <returns>Array of names or empty array if no culture was detected</returns>
    Public Function GetLocalCultureNames() As String() Implements RenraRia.Localization.ILocalizationResource.GetLocalCultureNames
        Return New String() {"de", ""}
    End Function

    ''' <summary>Get the current culture name</summary>
    ''' <returns>The culture name or empty as string</returns>
    Private Function GetCurrentCultureName() As String Implements RenraRia.Localization.ILocalizationResource.GetCurrentCultureName
        If _CurrentCultureName Is Nothing Then
            If My.Application.Culture.Name.StartsWith("de") Then Return "de"
            Return ""
        End If
        Return _CurrentCultureName
    End Function

    ''' <summary>Returns all resource names and the values with the given culture</summary>
    ''' <param name="culture">The culture name</param>
    ''' <param name="Names">[out] Array of the resource names</param>
    ''' <param name="Values">[out] Array of localized values</param>
    ''' <returns>True if success otherwise false (not supported language or load error)</returns>
    Private Function GetCultureData(ByVal culture As String, ByRef Names() As String, ByRef Values() As String) As Boolean Implements RenraRia.Localization.ILocalizationResource.GetCultureData
        Names = [Enum].GetNames(GetType(ResourceIndex))
        If _Resources Is Nothing Then
            Values = GetLocalResources(GetCurrentCultureName, Nothing)
        Else
            Values = CType(_Resources.Clone, String())
        End If
        Return True
    End Function

    ''' <summary>Assigns localized resource texts to resource names and reset the Resources to given language</summary>
    ''' <param name="culture">The culture name, empty if default</param>
    ''' <param name="Names">Array of resource names or empty if reset to default names</param>
    ''' <param name="Values">Array of localized values the indices of Values fits to indices of Names</param>
    ''' <returns>True if success otherwise false</returns>
    Private Function SetCultureData(ByVal culture As String, ByVal Names() As String, ByVal Values() As String) As Boolean Implements RenraRia.Localization.ILocalizationResource.SetCultureData
        Dim ResIDs() As String = [Enum].GetNames(GetType(ResourceIndex)) 'the string array for all resources
        Dim Index As ResourceIndex                      'The index for the resource
        Dim res() As String = GetLocalResources(culture, Nothing)    'the string array with the current resources
        'set the "new" resource
        For i As Integer = 0 To Names.GetUpperBound(0)
            If [Enum].TryParse(Names(i), Index) Then res(CInt(Index)) = Values(i)
        Next
        _CurrentCultureName = culture
        _Resources = res
        Return True
    End Function

    ''' <summary>Set the current culture name (Reset the resource to given name)</summary>
    ''' <param name="culture">The culture name, empty if default</param>
    Private Shadows Sub SetCurrentCultureName(ByVal culture As String) Implements RenraRia.Localization.ILocalizationResource.SetCurrentCultureName
        If _LocalizationBase IsNot Nothing Then
            Dim Section As INI.Section
            Section = _LocalizationBase.LoadResourceDataSection(culture, GetResourceClassName())
            If Section IsNot Nothing Then
                _Resources = RenraRia.Localization.LanguageResourceBase.LoadLocalizationFromSection(Section, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(CStr(""), Nothing))
                If _Resources IsNot Nothing Then
                    _CurrentCultureName = culture
                    Exit Sub
                End If
            End If
        End If
        _Resources = GetLocalResources(culture, _CurrentCultureName)
    End Sub

#End Region

    ''' <summary>
    ''' Reset INIT
    ''' </summary>
    Public Sub ResetINIT()
        If mv_WinProperty IsNot Nothing Then
            mv_WinProperty.Reset()
        End If
    End Sub

    ''' <summary>Reset all picture pars</summary>
    ''' <remarks>Reset all picture pars</remarks>
    Public Sub ClearPicture()
        SaveTimer.Stop()
        _Dirty = ChangeType.Nothing
        ImageView.Image = Nothing
        _Exif = Nothing
        _XMP = Nothing
        _Picture = Nothing
        Rating.Visible = False
        tslSelection.Visible = False
    End Sub

    ''' <summary>Current used picture</summary>
    ''' <value>Readonly property for picture</value>
    ''' <returns>The picture object</returns>
    Public ReadOnly Property Picture() As RenraRia.Picture.Picture
        Get
            Return _Picture
        End Get
    End Property
End Class
