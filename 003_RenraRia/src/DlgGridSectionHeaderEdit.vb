' This dialog edits a grid section header. It takes a grid, a row, a name and two colors, and lets
' the user change the name and pick fore and back colors. On OK it raises Result with the same
' grid and row plus the edited values. The dialog's text strings sit in a shared array indexed by
' ResourceIndex. That array is filled from a language-resource INI section when one exists,
' otherwise from built-in defaults, and the ILocalizationResource members read, replace or reload
' it.
Imports System.Windows.Forms
Imports RenraRia
Imports RenraRia.MessageBox

Partial Public Class DlgGridSectionHeaderEdit
    Implements Localization.ILocalizationResource

    ''' <summary>
    ''' Member names are the keys looked up in the resource section and also the indices into
    ''' _Resources. GetLocalResources builds a one-element array, which fits the single member, so
    ''' each new member also needs its own slot there.
    ''' </summary>
    Public Enum ResourceIndex
        ParamNotValid
    End Enum

#Region " Event Handlers "

    Public Event Result(Grid As DataGridView, Row As DataGridViewRow, sname As String,
                          ForeColor As Color, BackColor As Color)
    ''' <summary>
    ''' Grid and row are not used by the dialog itself; they are only handed back in Result so the
    ''' subscriber knows which header was edited.
    ''' </summary>
    Private _Grid As DataGridView
    Private _Row As DataGridViewRow

#End Region

#Region " Konstruktor "

    Public Sub New(Grid As DataGridView, Row As DataGridViewRow, sname As String,
                     ForeColor As Color, BackColor As Color)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Initialisierungen nach dem InitializeComponent()-Aufruf hinzufügen.
        If Not String.IsNullOrEmpty(sname) Then
            txtSectionName.Text = sname
        End If

        ccmbBackColor.ViewboxAsBar = True
        ' Colors are preselected through Color.Name, so Color.Red shows as "Red".
        ccmbForeColor.Text = ForeColor.Name
        ccmbBackColor.Text = BackColor.Name

        _Grid = Grid
        _Row = Row

    End Sub

#End Region

#Region " Events "

    ''' <summary>
    ''' Handles the OK-Button.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OK_Button_Click(sender As System.Object, e As System.EventArgs) Handles OK_Button.Click

        ' SelectedIndex -1 means no color entry is chosen. The dialog then shows the localized
        ' message and stays open without raising Result.
        If String.IsNullOrEmpty(txtSectionName.Text) = True OrElse ccmbBackColor.SelectedIndex = -1 OrElse ccmbForeColor.SelectedIndex = -1 Then

            ' Parameter nicht korrekt eingegeben.
            RenraRia.MessageBox.Message.Show(Me, _Resources(ResourceIndex.ParamNotValid), "", eIcon.Information, eButton.Ok, eButton.None, "")
            Exit Sub

        End If

        DialogResult = Windows.Forms.DialogResult.Ok
        ' Result is raised before Close, so subscribers get the values while the dialog's controls
        ' still exist.
        RaiseEvent Result(_Grid, _Row, Me.txtSectionName.Text, ccmbForeColor.CurrentColor, ccmbBackColor.CurrentColor)
        Me.Close()

    End Sub

    ''' <summary>
    ''' Handles the Cancel-Button.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Cancel_Button_Click(sender As System.Object, e As System.EventArgs) Handles Cancel_Button.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub DlgGridSectionHeaderEdit_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Focus is set in Shown because the text box cannot take focus before the form is visible.
        txtSectionName.Focus()
    End Sub

#End Region

#Region " ILocalizationResource "

    Private Shared ReadOnly _ResourceClassName As String = "DlgGridSectionHeaderEdit"

    ''' <summary>
    ''' This initializer runs LoadDialogResource when the class is first used. The fields below have
    ''' no initializers, so the values that call assigns to them are kept.
    ''' </summary>
    Private Shared _Resources As String() = LoadDialogResource()

    Private Shared WithEvents _LocalizationBase As Localization.LanguageResourceBase

    Private Shared _CurrentCultureName As String

    ' Load local resources.
    Public Shared Function GetLocalResources(CultureName As String, ByRef CurrentCulture As String) As String()
        ' Only the first two letters are compared, so "en-US" and "en" both take the English
        ' branch. Both branches return a single empty string and differ only in the culture name
        ' they report.
        Select Case If(CultureName.Length > 2, CultureName.Substring(0, 2), CultureName)
            Case "en"
                CurrentCulture = "en"
                Dim Temp As String()
                ReDim Temp(0)
                Temp(0) = ""
                Return Temp
            Case Else
                CurrentCulture = ""
                Dim Temp As String()
                ReDim Temp(0)
                Temp(0) = ""
                Return Temp
        End Select
    End Function

    Private Shared Function LoadDialogResource() As String()

        _LocalizationBase = Localization.LocalizationBase.LanguageResource
        Dim CultureName As String = My.Application.Culture.Name
        If _LocalizationBase IsNot Nothing Then
            ' Load resource of current UI culture.
            Dim Section As INI.Section = _LocalizationBase.LoadResourceDataSection(CultureName, _ResourceClassName)
            If Section IsNot Nothing Then
                _CurrentCultureName = CultureName
                ' Keys missing from the section fall back to GetLocalResources. Passing Nothing
                ' ByRef leaves _CurrentCultureName as set just above.
                Return Localization.LanguageResourceBase.LoadLocalizationFromSection(Section, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(CultureName, Nothing))
            End If
        End If

        ' Delivers the resources of the current UI culture.
        Return GetLocalResources(CultureName, _CurrentCultureName)

    End Function

    Public Shared Function ResourceNames() As String()
        Return [Enum].GetNames(GetType(ResourceIndex))
    End Function

    Private Function GetResourceClassName() As String Implements Localization.ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    Private Function GetLocalCultureNames() As String() Implements Localization.ILocalizationResource.GetLocalCultureNames
        Dim CultureNames As String() = {
            "en",
            "de"
        }
        Return CultureNames
    End Function

    Private Function GetCurrentCultureName() As String Implements Localization.ILocalizationResource.GetCurrentCultureName

        If _CurrentCultureName IsNot Nothing Then
            Return _CurrentCultureName
        Else
            ' With no culture recorded yet, "en" is reported only when the application culture
            ' starts with "en"; any other culture gives "".
            If My.Application.Culture.Name.StartsWith("en") Then : Return "en"
            Else : Return ""
            End If
        End If

    End Function

    Private Function GetCultureData(CultureName As String, ByRef ResourceNames As String(),
                                    ByRef Values As String()) As Boolean Implements Localization.ILocalizationResource.GetCultureData

        ' The names of the resources.
        ResourceNames = [Enum].GetNames(GetType(ResourceIndex))

        ' The value of the resources.
        If _Resources Is Nothing Then
            ' Default culture resources.
            Values = GetLocalResources(GetCurrentCultureName(), Nothing)
        Else
            ' The value of the current culture.
            Dim _ResourcesTemp As String() = _Resources.Clone()
            ' A clone is handed out, so a caller that edits Values does not change the live
            ' strings.
            Values = _ResourcesTemp
        End If

        Return True

    End Function

    Private Function SetCultureData(CultureName As String, ByVal ResourceNames As String(),
                                    ByVal Values As String()) As Boolean Implements Localization.ILocalizationResource.SetCultureData

        ' The names of the resources.
        Dim RNames As String() = [Enum].GetNames(GetType(ResourceIndex))

        ' The value of the resources.
        Dim _ResourcesTemp As String() = GetLocalResources(CultureName, Nothing)
        ' Names that parse to no ResourceIndex member are skipped. Values must hold at least as
        ' many entries as ResourceNames.
        For i = 0 To ResourceNames.GetUpperBound(0)
            Dim rId As ResourceIndex
            If [Enum].TryParse(ResourceNames(i), rId) Then
                _ResourcesTemp(rId) = Values(i)
            End If
        Next
        _CurrentCultureName = CultureName
        _Resources = _ResourcesTemp

        Return True

    End Function

    Private Sub SetCurrentCultureName(CultureName As String) Implements Localization.ILocalizationResource.SetCurrentCultureName

        ' Load resources of UI culture.
        If _LocalizationBase IsNot Nothing Then
            Dim Section As INI.Section = _LocalizationBase.LoadResourceDataSection(CultureName, GetResourceClassName())
            If Section IsNot Nothing Then

                ' Defaults here come from GetLocalResources(""), the non-English branch, whatever
                ' CultureName is. If this yields Nothing, the code falls through to the local
                ' resources below.
                _Resources = Localization.LanguageResourceBase.LoadLocalizationFromSection(Section, [Enum].GetNames(GetType(ResourceIndex)),
                                                                                           GetLocalResources("", Nothing))

                If _Resources IsNot Nothing Then
                    _CurrentCultureName = CultureName
                    Return
                End If
            End If
        End If

        ' Load local resources.
        _Resources = GetLocalResources(CultureName, _CurrentCultureName)

    End Sub

#End Region

End Class
