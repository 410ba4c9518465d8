Imports RenraRia.Localization

Partial Class frmStereo
    Inherits System.Windows.Forms.Form
    Implements ILocalizationResource

    Friend WithEvents numAdjustY As System.Windows.Forms.NumericUpDown
    Friend WithEvents numCropX As System.Windows.Forms.NumericUpDown
    Friend WithEvents labCropY As System.Windows.Forms.Label
    Friend WithEvents numCropY As System.Windows.Forms.NumericUpDown
    Friend WithEvents labCropX As System.Windows.Forms.Label
    Friend WithEvents labCropWidth As System.Windows.Forms.Label
    Friend WithEvents numCropWidth As System.Windows.Forms.NumericUpDown
    Friend WithEvents labCropHeight As System.Windows.Forms.Label
    Friend WithEvents numCropHeight As System.Windows.Forms.NumericUpDown
    Friend WithEvents btnCrop As ColorButton
    Friend WithEvents btnCropEntry As ColorButton
    Friend WithEvents labAspect As System.Windows.Forms.Label
    Friend WithEvents cmbCropFormat As WPComboBox

    Private Shared ReadOnly _ResourceClassName As String = ""
    Private Shared _Resources As String() = LoadResources()

    Protected WithEvents _Source As Thumbnail.View

    Public Sub New()
        _Source = Nothing
        _LeftImageNr = -1
        _RightImageNr = -1
        _Dirty = False
        _LeftZoomFaktor = -1.0
        _RightZoomFaktor = -1.0
        InitializeComponent()
        Init()
    End Sub

    Private Shared WithEvents _LocalizationBase As LanguageResourceBase

    Public Shared Function GetLocalResources(ByVal CultureName As String, ByRef CurrentCultureName As String) As String()
        Dim Values As String()
        If Microsoft.VisualBasic.Left(CultureName, 2) = "" Then
            Values = New String() {"", "", "", "", "", "", "", "", "", "", "", ""}
            _3DFilter = New String() {"", "", "", "", "", "", "", "", "", ""}
        Else
            Values = New String() {"", "", "", "", "", "", "", "", "", "", "", ""}
            _3DFilter = New String() {"", "", "", "", "", "", "", "", "", ""}
        End If
        Return Values
    End Function

    Public Shared Function ResourceNames() As String()
        Return [Enum].GetNames(GetType(frmStereo.LocalText))
    End Function

    Private Shared Function LoadResources() As String()
        _LocalizationBase = LocalizationBase.LanguageResource
        Dim Section As INI.Section
        Dim CultureName As String = My.Application.Culture.Name
        If _LocalizationBase IsNot Nothing Then
            Section = _LocalizationBase.LoadResourceDataSection(CultureName, _ResourceClassName)
            If Section IsNot Nothing Then
                _CurrentCultureName = CultureName
                Return LanguageResourceBase.LoadLocalizationFromSection(Section, [Enum].GetNames(GetType(frmStereo.LocalText)), GetLocalResources(CultureName, Nothing))
            End If
        End If
        Return GetLocalResources(CultureName, _CurrentCultureName)
    End Function

    Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    Public Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
        Dim Names(1) As String
        Names(0) = ""
        Names(1) = ""
        Return Names
    End Function
End Class
