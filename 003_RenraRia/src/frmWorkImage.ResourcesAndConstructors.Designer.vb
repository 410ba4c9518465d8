Partial Class frmWorkImage
    Inherits System.Windows.Forms.Form
    Implements RenraRia.Localization.ILocalizationResource

    Friend WithEvents tsmCrop43 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmCrop32 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmCrop169 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmCropDINLandscape As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tssCropHoch As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmCropOrigPortrait As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmCrop34 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmCrop23 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmCropDINPortrait As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsbFilter As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents grpCommand As WPGroupControl
    Friend WithEvents tlpCommand As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnDeleteWorkList As ColorButton
    Friend WithEvents lstWork As System.Windows.Forms.CheckedListBox
    Friend WithEvents tlpWorkFavorite As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnDeleteWorkFavorite As ColorButton
    Friend WithEvents btnAddWorkFavorite As ColorButton
    Friend WithEvents cmbWorkFavorites As WPComboBox

    Protected Shared FormatProvider As System.Globalization.CultureInfo = System.Globalization.CultureInfo.CreateSpecificCulture("`ŪȮ͗ђ")
    Private Shared ReadOnly _ResourceClassName As String = ""
    Private Shared _Resources As String() = LoadResources()

    Protected WithEvents _WorkFigure As InstantWorkBaseItem = New InstantWorkBaseItem

    Public Event Changed As ChangedEventHandler

    Private Shared WithEvents _LocalizationBase As RenraRia.Localization.LanguageResourceBase

    Public Shared Function GetLocalResources(cultureName As String, ByRef resourceCulture As String) As String()
        Dim result As String()
        If Microsoft.VisualBasic.Left(cultureName, 2) = "fŤ" Then
            result = New String() {"", "", "", "", "", "", ""}
            resourceCulture = "fŤ"
        Else
            result = New String() {"", "", "", "", "", "Gűɭͱ", ""}
            resourceCulture = ""
        End If
        Return result
    End Function

    Public Shared Function Resources(index As ResourceIndex) As String
        Return _Resources(index)
    End Function

    Public Shared Function ResourceNames() As String()
        Return [Enum].GetNames(GetType(ResourceIndex))
    End Function

    Private Shared Function LoadResources() As String()
        _LocalizationBase = RenraRia.Localization.LocalizationBase.LanguageResource
        Dim section As INI.Section
        Dim cultureName As String = My.Application.Culture.Name
        If _LocalizationBase IsNot Nothing Then
            section = _LocalizationBase.LoadResourceDataSection(cultureName, _ResourceClassName)
            If section IsNot Nothing Then
                _CurrentCultureName = cultureName
                Return RenraRia.Localization.LanguageResourceBase.LoadLocalizationFromSection(section, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(cultureName, Nothing))
            End If
        End If
        Return GetLocalResources(cultureName, _CurrentCultureName)
    End Function

    Private Function GetResourceClassName() As String Implements RenraRia.Localization.ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    Public Function GetLocalCultureNames() As String() Implements RenraRia.Localization.ILocalizationResource.GetLocalCultureNames
        Return New String() {"fŤ", ""}
    End Function

    Private Function GetCurrentCultureName() As String Implements RenraRia.Localization.ILocalizationResource.GetCurrentCultureName
        If _CurrentCultureName Is Nothing Then
            If My.Application.Culture.Name.StartsWith("fŤ") Then
                Return "fŤ"
            Else
                Return ""
            End If
        Else
            Return _CurrentCultureName
        End If
    End Function

    Private Function GetCultureData(cultureName As String, ByRef keys As String(), ByRef Values As String()) As Boolean Implements RenraRia.Localization.ILocalizationResource.GetCultureData
        keys = [Enum].GetNames(GetType(ResourceIndex))
        If _Resources IsNot Nothing Then
            Values = CType(_Resources.Clone(), String())
        Else
            Values = GetLocalResources(Me.GetCurrentCultureName(), Nothing)
        End If
        Return True
    End Function

    Private Function SetCultureData(cultureName As String, keys As String(), Values As String()) As Boolean Implements RenraRia.Localization.ILocalizationResource.SetCultureData
        Dim index As ResourceIndex
        Dim localized As String() = GetLocalResources(cultureName, Nothing)
        For i As Integer = 0 To keys.GetUpperBound(0)
            If [Enum].TryParse(Of ResourceIndex)(keys(i), index) Then
                localized(index) = Values(i)
            End If
        Next
        _CurrentCultureName = cultureName
        _Resources = localized
        Return True
    End Function

    Private Sub SetCurrentCultureName(cultureName As String) Implements RenraRia.Localization.ILocalizationResource.SetCurrentCultureName
        If _LocalizationBase IsNot Nothing Then
            Dim section As INI.Section = _LocalizationBase.LoadResourceDataSection(cultureName, GetResourceClassName())
            If section IsNot Nothing Then
                _Resources = RenraRia.Localization.LanguageResourceBase.LoadLocalizationFromSection(section, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources("", Nothing))
                If _Resources IsNot Nothing Then
                    _CurrentCultureName = cultureName
                    Return
                End If
            End If
        End If
        _Resources = GetLocalResources(cultureName, _CurrentCultureName)
    End Sub

    Public Sub New()
        Try
            _Intern = True
            InitializeComponent()
            WPImage.FigureItem.MouseSensitivity = 12
        Finally
            _Intern = False
        End Try
        _WorkFigure = New InstantWorkBaseItem
        Image.BaseFigure = _WorkFigure
        Try
            _Intern = True
            cmbColorFavorites.BeginUpdate()
            cmbColorFavorites.Items.Add(New INI.Key(_Resources(1), "", ""))
            cmbColorFavorites.Items.Add(New INI.Key("SŁɅ", "", ""))
        Finally
            cmbColorFavorites.EndUpdate()
            _Intern = False
        End Try
        UpdateControlStates()
    End Sub

    Public Sub New(iniFile As INI.FileBase, Optional toolStripManager As RenraRia.Initialization.MyToolStripManager = Nothing)
        Try
            InitializeComponent()
            WPImage.FigureItem.MouseSensitivity = 12
            _Intern = True
            _INI = iniFile
            _Init = New RenraRia.Initialization.InitClasses(Me, iniFile, "", toolStripManager)
            _Init.Add(numSrcTemperature)
            _Init.Add(numDestTemperature)
            _Init.Add(numBrightness)
            _Init.Add(numContrast)
            _Init.Add(numSaturation)
            _Init.Add(numHue)
            _Init.Add(numSrcGamma)
            _Init.Add(numDestGamma)
            _Init.Add(DirectCast(grpView, RenraRia.Initialization.Initable))
            _Init.Add(DirectCast(grpHistogramm, RenraRia.Initialization.Initable))
            _Init.Add(DirectCast(grpCommand, RenraRia.Initialization.Initable))
            _Init.Add(DirectCast(tlpGroup, RenraRia.Initialization.Initable))
            _Init.Load()
            If Not iniFile.SectionExists("") Then
                iniFile.SectionAdd("", True)
                Dim section As INI.Section = iniFile.Item("", True)
                section.KeyAdd(_Resources(1), "", "")
                section.KeyAdd("SŁɅ", "", "")
                section = Nothing
            End If
            Try
                cmbColorFavorites.BeginUpdate()
                cmbColorFavorites.Items.AddRange(iniFile.Item("", True).Keys())
            Finally
                cmbColorFavorites.EndUpdate()
            End Try
            If grpCommand.Parent Is Nothing Then
                tlpGroup.Controls.Add(grpCommand)
                tlpGroup.SetCellPosition(grpCommand, New TableLayoutPanelCellPosition(0, tlpGroup.Controls.Count))
            End If
        Finally
            _Intern = False
        End Try
        _WorkFigure = New InstantWorkBaseItem
        Image.BaseFigure = _WorkFigure
        UpdateControlStates()
    End Sub

    Protected Sub ReleaseSourceBitmap(disposing As Boolean)
        If disposing Then
            If _SourceBitmap IsNot Nothing Then
                _SourceBitmap.Dispose()
            End If
        End If
    End Sub

    Private Sub ClearImages()
        _SourceBitmapSource = Nothing
        _SourceImage = Nothing
        _Picture = Nothing
        If _WorkImage IsNot Nothing Then
            _WorkImage.Dispose()
        End If
        _WorkImage = Nothing
        If _SourceBitmap IsNot Nothing Then
            _SourceBitmap.Dispose()
        End If
        _SourceBitmap = Nothing
        If _ViewImage IsNot Nothing Then
            _ViewImage.Dispose()
        End If
        _ViewImage = Nothing
        If _HistogrammImageSrc IsNot Nothing Then
            _HistogrammImageSrc.Dispose()
        End If
        _HistogrammImageSrc = Nothing
        Image.Figures.Clear()
        _Dirty = False
        staDirty.Text = "#Ģȡ"
        staDirty.GetCurrentParent().Invalidate(True)
        lstWork.BeginUpdate()
        lstWork.Items.Clear()
        lstWork.EndUpdate()
    End Sub
End Class
