Imports System.Drawing.Imaging

Namespace RenraRia.Picture

Public Class PixelFormatTranslation

    Implements Localization.ILocalizationResource

    Private Shared WithEvents _LocalizationBase As Localization.LanguageResourceBase

    Private Shared _CurrentCultureName As String
    Private Shared ReadOnly _ResourceClassName As String = "PixelFormatTranslation"

    Private Shared _Resources() As String = GetLocalResources()

    Public Enum ResourceIndex
        DontCare
        Format1bppIndexed
        Format4bppIndexed
        Format8bppIndexed
        Format16bppGrayScale
        Format16bppRgb555
        Format16bppRgb565
        Format16bppArgb1555
        Format24bppRgb
        Format32bppRgb
        Format32bppArgb
        Format32bppPArgb
        Format48bppRgb
        Format64bppArgb
        Format64bppPArgb
        CMYK32
    End Enum

#Region "Local Languages"

    Public Shared Function GetLocalResources(ByVal CultureName As String, ByRef ActualCultureName As String) As String()

        Dim Resources() As String

        Select Case Left(CultureName, 2)

            Case ""

                Resources = New String() {
                    "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", ""}
                ActualCultureName = ""

            Case Else

                Resources = New String() {
                    "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", ""}
                ActualCultureName = ""

        End Select

        Return Resources

    End Function

    Private Shared Function GetLocalResources() As String()

        Dim Section As INI.Section

        ' Default resources
        _LocalizationBase = Localization.LocalizationBase.LanguageResource
        Dim CultureName As String = My.Application.Culture.Name

        If _LocalizationBase IsNot Nothing Then

            Section = _LocalizationBase.LoadResourceDataSection(CultureName, _ResourceClassName)

            If Section IsNot Nothing Then

                ' Return Language resource
                _CurrentCultureName = CultureName
                Return Localization.LanguageResourceBase.LoadLocalizationFromSection(Section, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(CultureName, Nothing))

            Else

                Return GetLocalResources(CultureName, _CurrentCultureName)

            End If

        Else

            Return GetLocalResources(CultureName, _CurrentCultureName)

        End If

    End Function

#End Region

#Region "Help Methods"

    Public Shared Function ResourceNames() As String()

        Return [Enum].GetNames(GetType(ResourceIndex))

    End Function

    Private Function GetResourceClassName() As String Implements Localization.ILocalizationResource.GetResourceClassName

        Return _ResourceClassName

    End Function

    Private Function GetLocalCultureNames() As String() Implements Localization.ILocalizationResource.GetLocalCultureNames

        Return New String() {"", ""}

    End Function

    Private Function GetCurrentCultureName() As String Implements Localization.ILocalizationResource.GetCurrentCultureName

        Return If(_CurrentCultureName IsNot Nothing, _CurrentCultureName, If(My.Application.Culture.Name.StartsWith("pt"), "", ""))

    End Function

    Private Function GetCultureData(ResourceClassName As String, ByRef ResourceNames As String(), ByRef Values As String()) As Boolean Implements Localization.ILocalizationResource.GetCultureData

        ResourceNames = [Enum].GetNames(GetType(ResourceIndex))

        If _Resources Is Nothing Then

            Values = GetLocalResources(GetCurrentCultureName(), Nothing)

        Else

            Values = _Resources.Clone

        End If

        Return True

    End Function

    Private Function SetCultureData(ResourceClassName As String, ResourceNames As String(), Values As String()) As Boolean Implements Localization.ILocalizationResource.SetCultureData

        Dim Names(), Data() As String
        Dim Index As ResourceIndex

        Names = [Enum].GetNames(GetType(ResourceIndex))
        Data = GetLocalResources(ResourceClassName, Nothing)

        For I As Integer = 0 To ResourceNames.GetUpperBound(0)

            If [Enum].TryParse(ResourceNames(I), Index) Then

                Data(Index) = Values(I)

            End If

        Next

        _CurrentCultureName = ResourceClassName
        _Resources = Data

        Return True

    End Function

#End Region

#Region "Static PixelFormat Functions"

    ''' <summary>Checks if a GDI+ graphic can be create uized this PixelFormat</summary>
    ''' <param name="PixelFormat">The PixelFormat that should tested</param>
    ''' <returns>True if a graphic can be used in a Graphic object, false otherwise</returns>
    ''' <remarks>GDI+ requires a pixel format to determin if the graphic should supportes an alpha transparent.</remarks>
    Public Shared Function CanGraphics(PixelFormat As PixelFormat) As Boolean

        If (PixelFormat And PixelFormat.Gdi) <> 0 Then

            If ((Not PixelFormat) And PixelFormat.Indexed) = 0 Then Return False

            If (PixelFormat And &HF) = 7 Then Return False

            Return True

        Else

            Return False

        End If

    End Function

    ''' <summary>Checkes if the PixelFormat contains an alpha channel (only true for PixelFormat which has "alpha" inside the Name)</summary>
    ''' <param name="PixelFormat">The PixelFormat that should tested</param>
    ''' <returns>True for transparent formats and false otherwise</returns>
    Public Shared Function IsTransparent(PixelFormat As PixelFormat) As Boolean

        Return (PixelFormat And (PixelFormat.Alpha Or PixelFormat.PAlpha)) <> 0

    End Function

    ''' <summary>Checks if the PixelFormat uses a color palette</summary>
    ''' <param name="PixelFormat">The PixelFormat that should tested</param>
    ''' <returns>True if the PixelFormat is indexed, false otherwise.</returns>
    Public Shared Function IsPaletteIndexed(PixelFormat As PixelFormat) As Boolean

        Return (PixelFormat And PixelFormat.Indexed) <> 0

    End Function

    ''' <summary>Number of Colors in the palette if the PixelFormat is indexed</summary>
    ''' <param name="PixelFormat">The PixelFormat that should be converted.</param>
    ''' <returns>Zero if the PixelFormat is not indexed otherwise a positiv value.</returns>
    Public Shared Function PaletteColors(PixelFormat As PixelFormat) As Integer

        Return (PixelFormat And &HF00) >> 8

    End Function

    ''' <summary>Returns the version of the PixelFormat</summary>
    ''' <param name="PixelFormat">The PixelFormat that version number should be converted.</param>
    ''' <returns>Version number.</returns>
    Public Shared Function Version(PixelFormat As PixelFormat) As Integer

        Return (PixelFormat And &HF000) >> 12

    End Function

    ''' <summary>Return the pure nummer of the PixelFormat</summary>
    ''' <param name="PixelFormat">The PixelFormat who's Nummer property should be converted.</param>
    ''' <returns>The Nummer of the PixelFormat</returns>
    Public Shared Function FormatNummer(PixelFormat As PixelFormat) As Integer

        Return PixelFormat And &HFF

    End Function

    Public Shared Function IsGDI(PixelFormat As PixelFormat) As Boolean

        Return (PixelFormat And PixelFormat.Gdi) <> 0

    End Function

    ''' <summary>Provides the name of the PixelFormat</summary>
    ''' <param name="PixelFormat">The PixelFormat from where the name should be taken.</param>
    ''' <returns>A culture sensitive name of the PixelFormat</returns>
    ''' <remarks>A reduced version of the enumeration identifier (easier to read and save in files)</remarks>
    Public Shared Function Name(PixelFormat As PixelFormat) As String

        Return _Resources(PixelFormat And &HFF)

    End Function

#End Region

#Region "PixelFormat"

    ''' <summary>
    ''' Returns the number of bits that a pixel occupies in memory.        
    ''' </summary>
    ''' <param name="PixelFormat"></param>
    ''' <returns>
    ''' Returns the number of bits that a pixel occupies in memory.
    ''' </returns>
    ''' <remarks>
    ''' This function return the number of bits that a pixel occupies in memory. Given the specified
    ''' pixel format. This function complements the function
    ''' <c>IsPaletteIndexed(PixelFormat)</c>. Which used to determine if a pixel format
    ''' specifies indexed color.
    ''' </remarks>
    Public Shared Function BitsPerPixel(PixelFormat As PixelFormat) As Integer

        Select Case PixelFormat

            Case PixelFormat.DontCare

                Return 0

            Case PixelFormat.Format1bppIndexed

                Return 1

            Case PixelFormat.Format4bppIndexed

                Return 4

            Case PixelFormat.Format8bppIndexed

                Return 8

            Case PixelFormat.Format16bppGrayScale

                Return 16

            Case PixelFormat.Format16bppRgb555

                Return 15

            Case PixelFormat.Format16bppRgb565

                Return 16

            Case PixelFormat.Format16bppArgb1555

                Return 16

            Case PixelFormat.Format24bppRgb

                Return 24

            Case PixelFormat.Format32bppRgb

                Return 32

            Case PixelFormat.Format32bppArgb

                Return 32

            Case PixelFormat.Format32bppPArgb

                Return 32

            Case PixelFormat.Format48bppRgb

                Return 48

            Case PixelFormat.Format64bppArgb

                Return 64

            Case PixelFormat.Format64bppPArgb

                Return 64

            Case CType(&H200F, PixelFormat) ' CMYK32 (Adobe plug-in defined).

                Return 32

        End Select

        Return 0

    End Function

#End Region

#Region "Translation Function to WPF PixelFormat"

    Public Shared Function TranslatePixelFormat(PixelFormat As System.Windows.Media.PixelFormat) As PixelFormat

        Select Case PixelFormat

            Case System.Windows.Media.PixelFormats.Bgr24, System.Windows.Media.PixelFormats.Rgb24

                Return System.Drawing.Imaging.PixelFormat.Format24bppRgb

            Case System.Windows.Media.PixelFormats.Bgr32

                Return System.Drawing.Imaging.PixelFormat.Format32bppRgb

            Case System.Windows.Media.PixelFormats.Bgr555

                Return System.Drawing.Imaging.PixelFormat.Format16bppRgb555

            Case System.Windows.Media.PixelFormats.Bgr565

                Return System.Drawing.Imaging.PixelFormat.Format16bppRgb565

            Case System.Windows.Media.PixelFormats.Bgra32

                Return System.Drawing.Imaging.PixelFormat.Format32bppArgb

            Case System.Windows.Media.PixelFormats.Pbgra32

                Return System.Drawing.Imaging.PixelFormat.Format32bppPArgb

            Case System.Windows.Media.PixelFormats.Rgb48

                Return System.Drawing.Imaging.PixelFormat.Format48bppRgb

            Case System.Windows.Media.PixelFormats.Rgba64

                Return System.Drawing.Imaging.PixelFormat.Format64bppArgb

            Case System.Windows.Media.PixelFormats.Prgba64

                Return System.Drawing.Imaging.PixelFormat.Format64bppPArgb

            Case System.Windows.Media.PixelFormats.Indexed1

                Return System.Drawing.Imaging.PixelFormat.Format1bppIndexed

            Case System.Windows.Media.PixelFormats.Indexed4

                Return System.Drawing.Imaging.PixelFormat.Format4bppIndexed

            Case System.Windows.Media.PixelFormats.Indexed8

                Return System.Drawing.Imaging.PixelFormat.Format8bppIndexed

            Case System.Windows.Media.PixelFormats.Cmyk32

                Return CType(&H200F, System.Drawing.Imaging.PixelFormat) ' CMYK32 (Adobe plug-in defined).

        End Select

        Return System.Drawing.Imaging.PixelFormat.Undefined

    End Function

    Public Shared Function TranslatePixelFormat(PixelFormat As PixelFormat) As System.Windows.Media.PixelFormat

        Select Case PixelFormat

            Case PixelFormat.Format24bppRgb

                Return System.Windows.Media.PixelFormats.Bgr24

            Case PixelFormat.Format32bppRgb

                Return System.Windows.Media.PixelFormats.Bgr32

            Case PixelFormat.Format16bppRgb555

                Return System.Windows.Media.PixelFormats.Bgr555

            Case PixelFormat.Format16bppRgb565

                Return System.Windows.Media.PixelFormats.Bgr565

            Case PixelFormat.Format32bppArgb

                Return System.Windows.Media.PixelFormats.Bgra32

            Case PixelFormat.Format32bppPArgb

                Return System.Windows.Media.PixelFormats.Pbgra32

            Case PixelFormat.Format48bppRgb

                Return System.Windows.Media.PixelFormats.Rgb48

            Case PixelFormat.Format64bppArgb

                Return System.Windows.Media.PixelFormats.Rgba64

            Case PixelFormat.Format64bppPArgb

                Return System.Windows.Media.PixelFormats.Prgba64

            Case PixelFormat.Format1bppIndexed

                Return System.Windows.Media.PixelFormats.Indexed1

            Case PixelFormat.Format4bppIndexed

                Return System.Windows.Media.PixelFormats.Indexed4

            Case PixelFormat.Format8bppIndexed

                Return System.Windows.Media.PixelFormats.Indexed8

            Case CType(&H200F, PixelFormat) ' CMYK32 (Adobe plug-in defined).

                Return System.Windows.Media.PixelFormats.Cmyk32

        End Select

        Return Nothing

    End Function

#End Region

    Private Sub SetCurrentCultureName(lc As String) Implements Localization.ILocalizationResource.SetCurrentCultureName
        Dim sec As INI.Section = Nothing
        If _LocalizationBase IsNot Nothing Then sec = _LocalizationBase.LoadResourceDataSection(lc, GetResourceClassName())
        If sec IsNot Nothing Then
            _Resources = RenraRia.Localization.LanguageResourceBase.LoadLocalizationFromSection(sec, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(lc, Nothing))
            If _Resources IsNot Nothing Then
                _CurrentCultureName = lc
                Exit Sub
            End If
        End If
        _Resources = GetLocalResources(lc, _CurrentCultureName)
    End Sub
End Class

End Namespace
