Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports RenraRia.Initialization
Imports RenraRia.Localization
Imports WPImage

Partial Public Class dlgFigureHelper
    Inherits System.Windows.Forms.Form
    Implements ILocalizationResource

    ''' <summary>
    ''' Copied from the base figure in the constructor. The unit conversions below read only _DPIX.
    ''' </summary>
    Protected _DPIX As Double = 300.0!
    Protected _DPIY As Double = 300.0!
    ''' <summary>
    ''' True while OnLoad restores saved control values. During that time
    ''' cmbFormat_SelectedIndexChanged does not prompt for a user format.
    ''' </summary>
    Protected _InitLoad As Boolean = False
    ''' <summary>
    ''' The unit the width fields currently show. cmbUnit_SelectedIndexChanged converts from it to
    ''' the newly chosen unit.
    ''' </summary>
    Protected _Unit As WorldUnit = WorldUnit.mm
    ''' <summary>
    ''' The format to return to when the user cancels the custom-size prompts.
    ''' </summary>
    Private _LastFormatIndex As Integer = 3

#Region "ILocalizationResource"

    ''' <summary>
    ''' Starts from the local resources for the culture and overwrites each entry whose ID parses as
    ''' a ResourceIndex name; other IDs are skipped. Values must have an entry for every index of
    ''' IDList. The method returns True in every case.
    ''' </summary>
    Public Function SetCultureData(CultureName As String, IDList() As String, Values() As String) As Boolean Implements ILocalizationResource.SetCultureData
        Dim ResEnum() As String = [Enum].GetNames(GetType(ResourceIndex))
        Dim e As ResourceIndex
        Dim r() As String = GetLocalResources(CultureName, Nothing)

        For i As Integer = 0 To IDList.GetUpperBound(0)
            If [Enum].TryParse(IDList(i), e) = False Then Continue For

            'Update resource
            r(e) = Values(i)
        Next
        _CurrentCultureName = CultureName
        _Resources = r
        Return True
    End Function

    ''' <summary>
    ''' First tries the localization base, using local resources as defaults for missing keys. Only
    ''' that path updates _CurrentCultureName. If no section or no result is found, local resources
    ''' are loaded with the previous culture name passed along.
    ''' </summary>
    Public Sub SetCurrentCultureName(CultureName As String) Implements ILocalizationResource.SetCurrentCultureName
        If _LocalizationBase Is Nothing = False Then
            Dim Section = _LocalizationBase.LoadResourceDataSection(CultureName, GetResourceClassName)

            If Section Is Nothing = False Then

                'Set language values
                _Resources = RenraRia.Localization.LanguageResourceBase.LoadLocalizationFromSection(Section, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources("", Nothing))
                If _Resources Is Nothing = False Then
                    _CurrentCultureName = CultureName
                    Exit Sub
                End If
            End If
        End If
        'Set language values
        _Resources = GetLocalResources(CultureName, _CurrentCultureName)
    End Sub


#End Region

    ''' <summary>
    ''' BaseFigure must not be Nothing, since both of its resolutions are read at once.
    ''' </summary>
    Public Sub New(BaseFigure As WPImage.BaseItem)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _BaseFigure = BaseFigure
        _DPIX = BaseFigure.HorizontalResolution
        _DPIY = BaseFigure.VerticalResolution
    End Sub

    ''' <summary>
    ''' Defaults are set first, then _WinInit.Load overwrites them with saved values. _InitLoad is
    ''' set around that load so the format handler does not open input boxes.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        HelpProvider.HelpNamespace = AppFunctions.HelpProvider
        cmbUnit.SelectedIndex = 0
        cmbArrange.SelectedIndex = 0
        cmbFormat.SelectedIndex = 3
        chkFormatImageOrElement.Checked = True
        cmbFrameColor.CurrentColor = Color.Gold
        numFrameWidth.Value = 10
        With cmbFrameType   'Init frame type (combobox)
            Try
                .BeginUpdate()
                .Items.Clear()
                ' The item order fixes the indexes cmbFrameType_SelectedIndexChanged relies on: 0
                ' None, 1 Solid, 2 Linear gradient, 3 Hatch. Index 2 is the default.
                .Items.AddRange(New Object() {PenSerializeable.BrushType.None, PenSerializeable.BrushType.SolidBrush,
                                              PenSerializeable.BrushType.LinearGradientBrush, PenSerializeable.BrushType.HatchBrush})
                .SelectedIndex = 2
            Finally
                .EndUpdate()
            End Try
        End With
        With cmbImageFormat   'Init image format (combobox)
            Try
                .BeginUpdate()
                .Items.Clear()
                .Items.AddRange(New Object() {FrameFlags.Fill, FrameFlags.Fit})
            Finally
                .EndUpdate()
            End Try
            .SelectedIndex = 0
        End With
        numPassepartoutWidth.Value = 5
        cmbPassepartoutColor.CurrentColor = Color.White
        With cmbDateFont   'Init combobox
            Try
                .BeginUpdate()
                .Items.Clear()
                .Items.AddRange(FontFamily.Families)
                ' FindStringExact returns -1 when no Arial family is listed, leaving no selection.
                ' CreateFigures then uses the MonospaceFont name instead.
                .SelectedIndex = .FindStringExact("Arial")
            Finally
                .EndUpdate()
            End Try
        End With
        With cmbCopyrightFont   'Init combobox
            Try
                .BeginUpdate()
                .Items.Clear()
                .Items.AddRange(FontFamily.Families)
                .SelectedIndex = .FindStringExact("Arial")
            Finally
                .EndUpdate()
            End Try
        End With
        ' Registers the controls whose values are stored in and restored from the property file.
        _WinInit = New InitClasses(Me, AppFunctions.PropertyFile, My.Application.Info.ProductName, Nothing)
        _WinInit.Add(cmbUnit)
        _WinInit.Add(numCount)
        _WinInit.Add(cmbArrange)
        _WinInit.Add(cmbFormat)
        _WinInit.Add(radOrientationLandscape, False)
        _WinInit.Add(radOrienationPortrait, False)
        _WinInit.Add(cmbImageFormat)
        _WinInit.Add(chkFormatImageOrElement)
        _WinInit.Add(numDistance)
        _WinInit.Add(chkFrame)
        _WinInit.Add(chkPasspartout)
        _WinInit.Add(chkDateTimeOriginal)
        _WinInit.Add(numDateFontSize)
        _WinInit.Add(cmbDateFont)
        _WinInit.Add(cmbDateColor)
        _WinInit.Add(chkDateWithShadow)
        _WinInit.Add(chkCopyrightText)
        _WinInit.Add(numCopyrightFontSize)
        _WinInit.Add(cmbCopyrightFont)
        _WinInit.Add(cmbCopyrightColor)
        _WinInit.Add(cmbFrameColor)
        _WinInit.Add(numFrameWidth)
        _WinInit.Add(cmbFrameType)
        _WinInit.Add(cmbFrameSubType)
        _WinInit.Add(numPassepartoutWidth)
        _WinInit.Add(cmbPassepartoutColor)
        _InitLoad = True
        _WinInit.Load()
        ' The user format is stored as "short-long-unit". For example "100-150-mm" yields 100, 150
        ' and WorldUnit.mm. If the entry cannot be split or parsed, the exception is swallowed and
        ' _UserFormat stays unchanged.
        If _WinInit.PropertySection.KeyExists("UserFormat") = True Then
            Dim v() As String = _WinInit.PropertySection.KeyExt("UserFormat", "").Split("-".ToCharArray())
            Try
                _UserFormat = New Tuple(Of Double, Double, WorldUnit)(Val(v(0)), Val(v(1)), [Enum].Parse(GetType(WorldUnit), v(2)))
            Catch
            End Try
        End If
        _InitLoad = False
    End Sub

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        ' Writes the user format back in the same dash-separated form before all registered
        ' controls are saved.
        If _UserFormat Is Nothing = False Then
            With _WinInit.PropertySection
                .Key("UserFormat") = _UserFormat.Item1.ToString & "-" & _UserFormat.Item2.ToString & "-" & _UserFormat.Item3.ToString
            End With

        End If
        _WinInit.Save()
        MyBase.OnFormClosing(e)
    End Sub

    Public Function Create() As Boolean
        Dim ret As Boolean = False

        Return ret
    End Function

    Private Sub OK_Button_Click(sender As System.Object, e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As System.Object, e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' For example 10 mm at 300 dpi gives 118.11 px. All six conversions use the horizontal
    ''' resolution only.
    ''' </summary>
    Protected Function mm_pix(Value As Double) As Double
        Return Value * _DPIX / 25.4
    End Function

    Protected Function cm_pix(Value As Double) As Double
        Return Value * _DPIX / 2.54
    End Function

    Protected Function inch_pix(Value As Double) As Double
        Return Value * _DPIX
    End Function

    Protected Function pix_mm(Value As Double) As Double
        Return Value * 25.4 / _DPIX
    End Function

    Protected Function pix_cm(Value As Double) As Double
        Return Value * 2.54 / _DPIX
    End Function

    Protected Function pix_in(Value As Double) As Double
        Return Value / _DPIX
    End Function

    ''' <summary>
    ''' The index order (0 mm, 1 cm, 2 inch, otherwise pixel) matches WorldUnit. The Double result
    ''' is rounded implicitly to Integer.
    ''' </summary>
    Protected Function Convert_toPixel(Value As Double) As Integer
        Select Case cmbUnit.SelectedIndex
            Case 1   'cm
                Return cm_pix(Value)
            Case 0   'mm
                Return mm_pix(Value)
            Case 2   'inch
                Return inch_pix(Value)
            Case Else   'Pixel
                Return Value
        End Select
    End Function

    ''' <summary>
    ''' Converts both width fields from the previous unit to pixels and then to the new one. For
    ''' example, 10 mm becomes 118.11 px, which is 0.3937 inch at 300 dpi. Pixel results are
    ''' rounded. Each result must lie within its NumericUpDown's range, because assigning Value
    ''' outside it throws.
    ''' </summary>
    Private Sub cmbUnit_SelectedIndexChanged(sender As Object, e As EventArgs)
        Dim FrameWidth As Double = System.Convert.ToDouble(numFrameWidth.Value)
        Dim PrevioustWidth As Double = System.Convert.ToDouble(numPassepartoutWidth.Value)
        Dim mycmb As ComboBox = CType(sender, ComboBox)

        'Convert to pixel
        Select Case _Unit
            Case WorldUnit.mm
                FrameWidth = mm_pix(FrameWidth)
                PrevioustWidth = mm_pix(PrevioustWidth)
            Case WorldUnit.cm
                FrameWidth = cm_pix(FrameWidth)
                PrevioustWidth = cm_pix(PrevioustWidth)
            Case WorldUnit.inch
                FrameWidth = inch_pix(FrameWidth)
                PrevioustWidth = inch_pix(PrevioustWidth)
        End Select
        'Convert
        Select Case mycmb.SelectedIndex
            Case 0   'mm
                FrameWidth = pix_mm(FrameWidth)
                PrevioustWidth = pix_mm(PrevioustWidth)
            Case 1   'cm
                FrameWidth = pix_cm(FrameWidth)
                PrevioustWidth = pix_cm(PrevioustWidth)
            Case 2   'inch
                FrameWidth = pix_in(FrameWidth)
                PrevioustWidth = pix_in(PrevioustWidth)
            Case 3   'Pixel
                FrameWidth = CInt(FrameWidth)
                PrevioustWidth = CInt(PrevioustWidth)
        End Select
        numFrameWidth.Value = FrameWidth
        numPassepartoutWidth.Value = PrevioustWidth
        ' Stored after converting, so the next change starts from this unit. This relies on
        ' cmbUnit's index order matching WorldUnit.
        _Unit = mycmb.SelectedIndex
        mycmb = Nothing
    End Sub

    ''' <summary>
    ''' The frame tab and the passepartout option are only usable while a frame is enabled.
    ''' </summary>
    Private Sub chkFrame_CheckedChanged(sender As Object, e As EventArgs)
        Select Case chkFrame.Checked
            Case True
                tabFrame.Enabled = True
                chkPasspartout.Enabled = True
            Case False
                tabFrame.Enabled = False
                chkPasspartout.Enabled = False
        End Select
    End Sub

    Private Sub chkPasspartout_CheckedChanged(sender As Object, e As EventArgs)
        Select Case chkPasspartout.Checked
            Case True
                numPassepartoutWidth.Enabled = True
                cmbPassepartoutColor.Enabled = True
            Case False
                numPassepartoutWidth.Enabled = False
                cmbPassepartoutColor.Enabled = False
        End Select
    End Sub

    ''' <summary>
    ''' Index -1 is skipped because there is no item to draw. Each family name is drawn in its own
    ''' font at the form's size. If building that font throws, as it does for families without a
    ''' regular style, the name is drawn in e.Font instead.
    ''' </summary>
    Private Sub cmbFont_DrawItem(sender As Object, e As System.Windows.Forms.DrawItemEventArgs) Handles cmbDateFont.DrawItem, cmbCopyrightFont.DrawItem
        If e.Index = -1 Then Exit Sub
        e.DrawBackground()   'Draw the background
        With CType(sender, ComboBox)
            Dim family As FontFamily = CType(.Items(e.Index), FontFamily)
            Dim fontToDraw As Font
            Try   'Build the font to draw with
                fontToDraw = New Font(family.Name, Me.Font.Size)
                Using fontToDraw
                    TextRenderer.DrawText(e.Graphics, family.Name, fontToDraw, e.Bounds, e.ForeColor,
                                          TextFormatFlags.VerticalCenter)
                End Using
            Catch
                TextRenderer.DrawText(e.Graphics, family.Name, e.Font, e.Bounds, e.ForeColor,
                                          TextFormatFlags.VerticalCenter)
            End Try
            family = Nothing
        End With
    End Sub

    ''' <summary>
    ''' For index 13 the user is asked for the long side and then the short side, with each prompt
    ''' repeated until the answer is numeric. An empty answer, which InputBox also returns on
    ''' Cancel, restores the previous format, or format 3 when the previous one was 13. During
    ''' _InitLoad no prompt is shown.
    ''' </summary>
    Private Sub cmbFormat_SelectedIndexChanged(sender As Object, e As EventArgs)
        With CType(sender, ComboBox)
            Select Case .SelectedIndex
                Case 13   'User defined
                    Dim ret As String = ""
                    Dim Width As Double
                    Dim Height As Double

                    If _InitLoad = True Then Exit Select
                    Do
                        ret = InputBox(_Resources(ResourceIndex.InputLongSide),
                                       _Resources(ResourceIndex.InputLongSideTitle), ret)
                        If String.IsNullOrEmpty(ret) = True Then
                            If _LastFormatIndex = 13 Then
                                .SelectedIndex = 3
                            Else
                                .SelectedIndex = _LastFormatIndex
                            End If
                            Exit Sub
                        End If
                        If IsNumeric(ret) = True Then
                            Try
                                Width = Val(ret.Replace("-", "/"))
                                Exit Do
                            Catch ex As Exception

                            End Try
                        Else
                            RenraRia.MessageBox.Message.Show(Me, _Resources(ResourceIndex.IncorrectInput),
                                                    _Resources(ResourceIndex.InputLongSideTitle), RenraRia.MessageBox.eIcon.Information,
                                                    RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                        End If
                    Loop   'Loop until input is numeric
                    Do
                        ' The short-side prompt is prefilled with the long-side answer, because
                        ' ret is reused.
                        ret = InputBox(_Resources(ResourceIndex.InputShortSide),
                                       _Resources(ResourceIndex.InputShortSideTitle), ret)
                        If String.IsNullOrEmpty(ret) = True Then
                            If _LastFormatIndex = 13 Then
                                .SelectedIndex = 3
                            Else
                                .SelectedIndex = _LastFormatIndex
                            End If
                            Exit Sub
                        End If
                        If IsNumeric(ret) = True Then
                            Try
                                Height = Val(ret.Replace("-", "/"))
                                Exit Do
                            Catch ex As Exception

                            End Try
                        Else
                            RenraRia.MessageBox.Message.Show(Me, _Resources(ResourceIndex.IncorrectInput),
                                                        _Resources(ResourceIndex.InputShortSideTitle), RenraRia.MessageBox.eIcon.Information,
                                                        RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None, "")
                        End If
                    Loop   'Loop until input is numeric
                    ' Stored as (short side, long side, current unit). CreateFigures takes Item2
                    ' as the width and Item1 as the height.
                    _UserFormat = New Tuple(Of Double, Double, WorldUnit)(Height, Width, cmbUnit.SelectedIndex)
            End Select
            ' A cancelled prompt leaves through Exit Sub before this line, so only completed
            ' selections are recorded here.
            _LastFormatIndex = .SelectedIndex
        End With
    End Sub

    ''' <summary>
    ''' Fills the sub-type list according to the frame type index set up in OnLoad. None and Solid
    ''' clear the selection and disable the list. Gradient lists RectangleFrameType values. Hatch
    ''' lists HatchStyle names as strings, which CreateFigures parses back with Enum.Parse.
    ''' </summary>
    Private Sub cmbFrameType_SelectedIndexChanged(sender As Object, e As EventArgs)
        cmbFrameSubType.Enabled = True
        Select Case cmbFrameType.SelectedIndex
            Case 0   'None
                cmbFrameSubType.SelectedIndex = -1
                cmbFrameSubType.Enabled = False
            Case 1   'Solid brush
                cmbFrameSubType.SelectedIndex = -1
                cmbFrameSubType.Enabled = False
            Case 2   'Linear gradient brush
                With cmbFrameSubType   'Init combobox
                    Try
                        .BeginUpdate()
                        .Items.Clear()
                        .Items.AddRange(New Object() {RectangleFigure.RectangleFrameType.Flat, RectangleFigure.RectangleFrameType.Window,
                                                      RectangleFigure.RectangleFrameType.Symmetric})
                    Finally
                        .EndUpdate()
                    End Try
                End With
            Case 3   'Hatch brush
                With cmbFrameSubType
                    Try
                        .BeginUpdate()
                        .Items.Clear()
                        .Items.AddRange([Enum].GetNames(GetType(HatchStyle)))
                    Finally
                        .EndUpdate()
                    End Try
                End With
        End Select
    End Sub

End Class
