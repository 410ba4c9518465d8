' Holds the control fields and startup values of a picture save-format dialog, plus its shared
' table of localized strings. The string table is loaded once, when the type is first used: if a
' language resource section exists for the current culture, its values overlay the built-in
' defaults; otherwise the German or neutral defaults are used. Resource reads that table by enum
' index. The ILocalizationResource members let outside code read a copy of the table, replace it,
' or switch culture, and each of these paths updates the shared culture name. A shared
' color-inversion matrix is also kept here.
Imports System.Drawing.Imaging
Imports RenraRia.Localization

Partial Public Class dlgPictureSaveFormat
    Inherits System.Windows.Forms.Form
    Implements ILocalizationResource

    Friend WithEvents chkPCXTransparency As System.Windows.Forms.CheckBox
    Friend WithEvents cmbPCXCompression As WPComboBox
    Friend WithEvents chkBMPTransparency As System.Windows.Forms.CheckBox
    Friend WithEvents cmbBMPCompression As WPComboBox
    Friend WithEvents labBMPInfo As System.Windows.Forms.Label
    Friend WithEvents numBMPQuality As System.Windows.Forms.NumericUpDown
    Friend WithEvents cmbBMPSubSampling As WPComboBox
    Friend WithEvents cmbPixelFormat As WPComboBox
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Grundwerte des Dialogs vor dem Füllen der Karten: die Liste der Ausschnitte, die Rastwerte
    ''' des Maßstabsreglers (übliche Bildbreiten) und die Pixelformate der ersten Karte.
    ''' </summary>
    Private Sub InitializeControls()
        _CropRectangles = New List(Of Rectangle)
        _ScaleValues = {160, 320, 480, 640, 800, 1024, 1280, 1600, 1920, 2048, 2560, 3200, 3840, 4096, 5120, 6400, 7680, 8192}
        SetPixelFormat()
    End Sub

#Region "ILocalizationResource Support"
    ''' <summary>
    ''' This is declared before _Resources because shared initializers run in textual order, and
    ''' InitLocalization already needs this class name.
    ''' </summary>
    Private Shared ReadOnly _ResourceClassName As String = GetType(dlgPictureSaveFormat).FullName
    Private Shared _Resources As String() = InitLocalization()
    ''' <summary>
    ''' This has no initializer, so the value InitLocalization assigns while _Resources is being
    ''' initialized is not overwritten afterwards.
    ''' </summary>
    Private Shared WithEvents _LocalizationBase As LanguageResourceBase
    Private Shared _CurrentCultureName As String

    ''' <summary>
    ''' The matrix negates red, green and blue, and the last row adds 1 to each, so a channel value
    ''' c becomes 1 - c while alpha passes through unchanged. For example, red 0.2 becomes 0.8.
    ''' </summary>
    Protected Shared _InversColorMatrix As ColorMatrix = New ColorMatrix(New Single()() {
        New Single() {-1.0F, 0.0F, 0.0F, 0.0F, 0.0F},
        New Single() {0.0F, -1.0F, 0.0F, 0.0F, 0.0F},
        New Single() {0.0F, 0.0F, -1.0F, 0.0F, 0.0F},
        New Single() {0.0F, 0.0F, 0.0F, 1.0F, 0.0F},
        New Single() {1.0F, 1.0F, 1.0F, 0.0F, 1.0F}})

    Public Shared Function GetLocalResources(ByVal CultureName As String, ByRef FallbackLanguage As String) As String()
        ' Only the first two characters are compared, so both "de" and "de-CH" take the German
        ' branch.
        Select Case Microsoft.VisualBasic.Left(CultureName, 2)
            Case "de" ' German
                FallbackLanguage = "de"
                Return {"", "", "", "", "", "", "", "", "", "", "", ""}
            Case Else
                FallbackLanguage = ""
                Return {"", "", "", "", "", "", "", "", "", "", "", ""}
        End Select
    End Function

    Private Shared Function InitLocalization() As String()
        _LocalizationBase = LocalizationBase.LanguageResource
        Dim LangData As INI.Section
        Dim CultureName As String = My.Application.Culture.Name
        If _LocalizationBase IsNot Nothing Then
            LangData = _LocalizationBase.LoadResourceDataSection(CultureName, _ResourceClassName)
            If LangData IsNot Nothing Then
                _CurrentCultureName = CultureName
                ' Passing Nothing to the ByRef fallback parameter throws the fallback name away.
                ' Values found in the section replace the built-in defaults, and names it lacks
                ' keep the defaults.
                Return LanguageResourceBase.LoadLocalizationFromSection(LangData, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(CultureName, Nothing))
            End If
        End If
        ' The shared culture name is passed ByRef here, so it is set to "de" or "" to match the
        ' defaults that are returned.
        Return GetLocalResources(CultureName, _CurrentCultureName)
    End Function

    Private Shared Function Resource(ByVal Index As ResourceIndex) As String
        ' Index must lie within the loaded table.
        Return _Resources(Index)
    End Function

    Public Shared Function ResourceNames() As String()
        Return [Enum].GetNames(GetType(ResourceIndex))
    End Function

    Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    Private Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
        Return {"de", ""}
    End Function

    Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
        If _CurrentCultureName IsNot Nothing Then Return _CurrentCultureName
        Dim IsLocalCulture As Boolean = My.Application.Culture.Name.StartsWith("de")
        If IsLocalCulture Then
            Return "de"
        Else
            Return ""
        End If
    End Function

    Private Function GetCultureData(ByVal CultureName As String, ByRef ValueNames() As String, ByRef Values() As String) As Boolean Implements ILocalizationResource.GetCultureData
        ValueNames = [Enum].GetNames(GetType(ResourceIndex))
        If _Resources Is Nothing Then
            Values = GetLocalResources(GetCurrentCultureName(), Nothing)
        Else
            ' A copy is returned, so changes the caller makes do not reach the live strings.
            Values = CType(_Resources.Clone, String())
        End If
        Return True
    End Function

    Private Function SetCultureData(ByVal CultureName As String, ByVal ValueNames() As String, ByVal Values() As String) As Boolean Implements ILocalizationResource.SetCultureData
        Dim FieldNames() As String = [Enum].GetNames(GetType(ResourceIndex))
        ' Starting from the culture's defaults means that any entry not named in ValueNames keeps
        ' its built-in text. Names that are not ResourceIndex members are skipped. Values must be
        ' at least as long as ValueNames.
        Dim NewResources As String() = GetLocalResources(CultureName, Nothing)
        For x As Integer = 0 To ValueNames.GetUpperBound(0)
            Dim Idx As ResourceIndex
            If [Enum].TryParse(Of ResourceIndex)(ValueNames(x), Idx) Then
                NewResources(CType(Idx, Integer)) = Values(x)
            End If
        Next
        _CurrentCultureName = CultureName
        _Resources = NewResources
        Return True
    End Function

    Private Sub SetCurrentCultureName(ByVal CultureName As String) Implements ILocalizationResource.SetCurrentCultureName
        If _LocalizationBase IsNot Nothing Then
            Dim LangData As INI.Section = _LocalizationBase.LoadResourceDataSection(CultureName, _ResourceClassName)
            If LangData IsNot Nothing Then
                _Resources = LanguageResourceBase.LoadLocalizationFromSection(LangData, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(CultureName, Nothing))
                _CurrentCultureName = CultureName
                Return
            End If
        End If
        ' When no section is found, the culture name is set to the fallback "de" or "" instead of
        ' the requested CultureName.
        _Resources = GetLocalResources(CultureName, _CurrentCultureName)
    End Sub
#End Region

End Class
