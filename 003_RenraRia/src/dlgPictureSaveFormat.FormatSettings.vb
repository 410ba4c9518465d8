Option Strict On
Option Explicit On
Option Infer Off
Option Compare Binary

Imports System.Drawing.Imaging
Imports RenraRia

Partial Public Class dlgPictureSaveFormat
    Inherits System.Windows.Forms.Form
    Implements RenraRia.Localization.ILocalizationResource

#Region "Formularfelder"

    ''' <summary>
    ''' Set only by the format-picker constructor when an INI is passed; OnFormClosing saves through
    ''' it.
    ''' </summary>
    Protected _WinInit As RenraRia.Initialization.InitClasses

    ''' <summary>
    ''' Positions into _Resources for the dialog's messages and texts; each value must match the
    ''' position of its string in that list.
    ''' </summary>
    Enum ResourceIndex As Integer

        MsgJXRICCWarning = 0
        MsgTitleICCProfile = 1
        MsgBMPCompressionWarningText = 2
        MsgBMPTransparencyWarningText = 3
        MsgBMPICCWarningText = 4
        MsgPixelFormatNotSupported = 5
        MsgPCXNoCompressionWarning = 6
        MsgTitleNoCompressionWarning = 7
        MsgPCXTransparencyWarning = 8
        MsgTitleTransparencyWarning = 9
        CompressionCCITT2D = 10
        MsgWebPFormat = 11

    End Enum

    Enum bScaleType As Integer

        Width = 0
        Height = 1

    End Enum

#End Region

#Region "JPEGXR-Einstellungen"

    ''' <summary>
    ''' The first compression entry turns the quality input off; every other entry turns it on.
    ''' </summary>
    Private Sub cmbJXRCompression_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbJXRCompression.SelectedIndexChanged

        Select Case cmbJXRCompression.SelectedIndex

            Case 0

                Me.labJXRQuality.Enabled = False
                Me.numJXRQuality.Enabled = False

            Case Else

                Me.labJXRQuality.Enabled = True
                Me.numJXRQuality.Enabled = True

        End Select

    End Sub

#End Region

#Region "BMP-Einstellungen"

    ''' <summary>
    ''' The frame is shown only while the label has text, so an empty info label does not leave an
    ''' empty box on the BMP tab.
    ''' </summary>
    Private Sub labBMPInfo_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles labBMPInfo.TextChanged

        If String.IsNullOrEmpty(Me.labBMPInfo.Text) = True Then
            Me.labBMPInfo.BorderStyle = BorderStyle.None
        Else
            Me.labBMPInfo.BorderStyle = BorderStyle.FixedSingle
        End If

    End Sub

    ''' <summary>
    ''' Only the second compression entry uses quality and subsampling. The sender is cast to
    ''' ComboBox, so this handler must stay wired to a ComboBox. The warning text is rebuilt after
    ''' each change.
    ''' </summary>
    Private Sub cmbBMPCompression_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbBMPCompression.SelectedIndexChanged

        Select Case DirectCast(sender, ComboBox).SelectedIndex

            Case 1

                numBMPQuality.Enabled = True
                cmbBMPSubSampling.Enabled = True

            Case Else

                numBMPQuality.Enabled = False
                cmbBMPSubSampling.Enabled = False

        End Select

        Me.BMPCompressionSubSamplingConcht()

    End Sub

    Private Sub chkBMPTransparency_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkBMPTransparency.CheckedChanged

        Me.BMPCompressionSubSamplingConcht()

    End Sub

    ''' <summary>
    ''' Builds the BMP warning text from the current settings: compression at index 1, transparency
    ''' checked, ICC copy checked. Entries are separated by a blank line, so compression plus
    ''' transparency yields two messages with one empty line between them. Each resource string gets
    ''' "." as its {0} argument.
    ''' </summary>
    Private Sub BMPCompressionSubSamplingConcht()

        Dim MyBuilder As New System.Text.StringBuilder

        'Compression
        If cmbBMPCompression.SelectedIndex = 1 Then
            MyBuilder.AppendLine(String.Format(_Resources(ResourceIndex.MsgBMPCompressionWarningText), "."))
        End If

        'Transparency
        If chkBMPTransparency.Checked = True Then

            If MyBuilder.Length > 0 Then
                MyBuilder.AppendLine()
            End If

            MyBuilder.AppendLine(String.Format(_Resources(ResourceIndex.MsgBMPTransparencyWarningText), "."))

        End If

        If chkICCCopy.Checked = True Then

            If MyBuilder.Length > 0 Then
                MyBuilder.AppendLine()
            End If

            MyBuilder.AppendLine(String.Format(_Resources(ResourceIndex.MsgBMPICCWarningText), "."))

        End If

        Me.labBMPInfo.Text = MyBuilder.ToString

    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Maps the selected tab and its sub-format index to a picture type, with -1 handled like 0.
    ''' For example, the JPEG tab with index 2 gives JPS. The PCX tab, and unlisted indices such as
    ''' PNG index 2, fall through to Type.Nothing.
    ''' </summary>
    Public ReadOnly Property Format() As RenraRia.Picture.Type

        Get

            Dim MyType As TabPage = Me.tbcParameter.SelectedTab

            If MyType Is tabJPEG Then

                Select Case cmbJPEGSubFormat.SelectedIndex

                    Case -1, 0

                        Return Picture.Type.JPEG

                    Case 1

                        Return Picture.Type.MPO

                    Case 2

                        Return Picture.Type.JPS

                    Case 3

                        Return Picture.Type.SSI

                End Select

            ElseIf MyType Is tabTiff Then

                Return Picture.Type.TIFF

            ElseIf MyType Is tabPNG Then

                Select Case cmbPNGSubFormat.SelectedIndex

                    Case -1, 0

                        Return Picture.Type.PNG

                    Case 1

                        Return Picture.Type.PNS

                End Select

            ElseIf MyType Is tabWebP Then

                Return Picture.Type.WEBP

            ElseIf MyType Is tabJPEGXR Then

                Return Picture.Type.JPEGXR

            ElseIf MyType Is tabBMP Then

                Return Picture.Type.BMP

            ElseIf MyType Is tabPPM Then

                Return Picture.Type.PPM

            End If

            Return Picture.Type.[Nothing]

        End Get

    End Property

    ''' <summary>
    ''' A stored extension wins and comes back unchanged, such as ".jpg". Only in the format-picker
    ''' path is a wildcard pattern such as "*.jpg" built from the selected tab. Is3D matters only
    ''' for JPEG and PNG, while the JPEG XR sub-format is always used. The PCX tab and unknown tabs
    ''' give "".
    ''' </summary>
    Public ReadOnly Property Extension(Optional ByVal Is3D As Boolean = False) As String
        Get

            If _NewExtension Is Nothing = False Then
                Return _NewExtension
            End If

            Dim MyType As TabPage = Me.tbcParameter.SelectedTab

            If MyType Is tabJPEG = True Then

                If Is3D = True Then
                    Select Case cmbJPEGSubFormat.SelectedIndex
                        Case -1, 0
                            Return "*.jpg"
                        Case 1
                            Return "*.mpo"
                        Case 2
                            Return "*.jps"
                        Case 3
                            Return "*.m3d"
                        Case Else
                            Return "*.jpg"
                    End Select
                Else
                    Return "*.jpg"
                End If

            ElseIf MyType Is tabTiff = True Then

                Return "*.tif"

            ElseIf MyType Is tabPNG = True Then

                If Is3D = True Then
                    Select Case cmbPNGSubFormat.SelectedIndex
                        Case -1, 0
                            Return "*.png"
                        Case 1
                            Return "*.pns"
                        Case Else
                            Return "*.png"
                    End Select
                Else
                    Return "*.png"
                End If

            ElseIf MyType Is tabWebP = True Then

                Return "*.webp"

            ElseIf MyType Is tabJPEGXR = True Then

                Select Case (cmbJXRSubFormat.SelectedIndex)

                    Case -1, 0
                        Return "*.jxr"

                    Case 1
                        Return "*.wdp"

                    Case 2
                        Return "*.hdp"

                    Case Else
                        Return "*.jxr"

                End Select

            ElseIf MyType Is tabBMP = True Then

                Return "*.bmp"

            ElseIf MyType Is tabPPM = True Then

                Return "*.ppm"

            End If

            Return ""

        End Get
    End Property

#End Region

#Region "Form"

    ''' <summary>
    ''' Persists settings only when an INI was supplied: the registered controls are saved first,
    ''' then the selected tab index is written under the tab control's name, the key the constructor
    ''' reads back.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(ByVal e As System.Windows.Forms.FormClosingEventArgs)

        Dim Eintrag As INI.Section

        'INI schreiben
        If Me._WinInit Is Nothing = False Then
            Me._WinInit.Save()

            Eintrag = Me._WinInit.PropertySection

            Eintrag.Key(Me.tbcParameter.Name & "") = Me.tbcParameter.SelectedIndex

        End If

        MyBase.OnFormClosing(e)

    End Sub

#End Region

#Region "PixelFormat"

    ''' <summary>
    ''' Refills the pixel-format combo with the formats the selected tab's encoder supports.
    ''' ColorList starts empty, so an unknown tab leaves the combo empty. ResumeLayout is in
    ''' Finally, so layout resumes even if a list lookup throws.
    ''' </summary>
    Private Sub SetPixelFormat()

        With Me.tbcParameter

            Dim ColorList() As PixelFormat = {}

            Try
                'Liste leeren
                Me.cmbPixelFormat.SuspendLayout()
                Me.cmbPixelFormat.Items.Clear()

                If .SelectedTab Is tabJPEG = True Then

                    ColorList = Picture.JPEG.SupportedPixelFormats

                ElseIf .SelectedTab Is tabTiff = True Then

                    ColorList = Picture.Tiff.SupportedPixelFormats

                ElseIf .SelectedTab Is tabPNG = True Then

                    ColorList = Picture.PNG.SupportedPixelFormats

                ElseIf .SelectedTab Is tabWebP = True Then

                    ' WebP and PPM expose their formats as collections and need ToArray; the other
                    ' formats assign an array directly.
                    ColorList = RenraRia.Picture.WebP.SupportedPixelFormats.ToArray()

                ElseIf .SelectedTab Is tabJPEGXR = True Then

                    ColorList = Picture.JPEGXR.SupportedPixelFormats

                ElseIf .SelectedTab Is tabBMP = True Then

                    ColorList = RenraRia.Picture.BMP.SupportedPixelFormats

                ElseIf .SelectedTab Is tabPPM = True Then

                    ColorList = RenraRia.Picture.PPM.SupportedPixelFormats.ToArray

                ElseIf .SelectedTab Is tabPCX = True Then

                    ColorList = Picture.PCX.SupportedPixelFormats

                Else

                    'Liste leeren
                    Me.cmbPixelFormat.Items.Clear()

                End If

                For intI As Integer = 0 To ColorList.Length - 1

                    Me.cmbPixelFormat.Items.Add(New ComboBoxPixelFormatItem(ColorList(intI)))

                Next

            Finally
                Me.cmbPixelFormat.ResumeLayout()
            End Try

        End With

    End Sub

    ''' <summary>
    ''' Because each Fill method sets SelectedTab, this handler also refills the pixel-format list
    ''' whenever that changes the selected index.
    ''' </summary>
    Private Sub tbcParameter_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbcParameter.SelectedIndexChanged

        Me.SetPixelFormat()

    End Sub

    ''' <summary>
    ''' Einzelnes Element
    ''' </summary>
    Public Class ComboBoxPixelFormatItem
        Implements RenraRia.Dialog.Routinen.ListBasics.ColorListItem

        ''' <summary>
        ''' Undefined until the constructor assigns a value through the property, which also sets
        ''' the colours.
        ''' </summary>
        Protected _PixelFormat As PixelFormat = PixelFormat.Undefined

#Region "Konstruktor"

        ''' <summary>
        ''' Neues Element erstellen
        ''' </summary>
        ''' <param name="PixelFormat"></param>
        Public Sub New(ByVal PixelFormat As PixelFormat)
            Me.PixelFormat = PixelFormat
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' PixelFormat
        ''' </summary>
        Public Property PixelFormat() As PixelFormat
            Get
                Return Me._PixelFormat
            End Get
            Set(ByVal value As PixelFormat)

                Me._PixelFormat = value

                ' Colour coding: palette-indexed formats and the value 8207 get maroon/red,
                ' formats whose Version is above 2 get yellow, and 15 or 16 bpp formats get
                ' orange. Every other format leaves all four colours empty, which the combo
                ' handler reads as "use the default look".
                If Picture.PixelFormatTranslation.IsPaletteIndexed(Me._PixelFormat) = True Then

                    Me.BackColor = Color.Maroon
                    Me.ForeColor = Color.White
                    Me.SelectedBackColor = Color.Red
                    Me.SelectedForeColor = Color.Yellow

                Else

                    Select Case Me._PixelFormat

                        Case CType(8207, System.Drawing.Imaging.PixelFormat)
                            Me.BackColor = Color.Maroon
                            Me.ForeColor = Color.White
                            Me.SelectedBackColor = Color.Red
                            Me.SelectedForeColor = Color.Yellow

                        Case Else

                            Select Case Picture.PixelFormatTranslation.Version(Me._PixelFormat)

                                Case Is > 2

                                    Me.BackColor = Color.Yellow
                                    Me.ForeColor = Color.Black
                                    Me.SelectedBackColor = Color.Goldenrod
                                    Me.SelectedForeColor = Color.Yellow

                                Case Else

                                    If {15, 16}.Contains(Picture.PixelFormatTranslation.BitsPerPixel(Me._PixelFormat)) = True Then
                                        Me.BackColor = Color.DarkOrange
                                        Me.ForeColor = Color.Black
                                        Me.SelectedBackColor = Color.Orange
                                        Me.SelectedForeColor = Color.LightYellow
                                    End If

                            End Select

                    End Select

                End If

            End Set
        End Property

        Public Property BackColor As Drawing.Color Implements RenraRia.Dialog.Routinen.ListBasics.ColorListItem.BackColor
        Public Property ForeColor As Drawing.Color Implements RenraRia.Dialog.Routinen.ListBasics.ColorListItem.ForeColor
        Public Property SelectedBackColor As Drawing.Color Implements RenraRia.Dialog.Routinen.ListBasics.ColorListItem.SelectedBackColor
        Public Property SelectedForeColor As Drawing.Color Implements RenraRia.Dialog.Routinen.ListBasics.ColorListItem.SelectedForeColor

#End Region

#Region "Routinen"

        ''' <summary>
        ''' The combo shows the translated pixel-format name instead of the enum value.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Picture.PixelFormatTranslation.Name(Me._PixelFormat)
        End Function

#End Region

    End Class

#Region "Formularfelder"

    ''' <summary>
    ''' Geändertes Element
    ''' </summary>
    Private Sub cmbPixelFormat_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPixelFormat.SelectedIndexChanged

        Select Case cmbPixelFormat.SelectedIndex

            Case -1

                cmbPixelFormat.BackColor = SystemColors.Window
                Me.cmbPixelFormat.ForeColor = Color.Black
                Me.cmbPixelFormat.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight

            Case Else

                'Farbe neu setzen
                With DirectCast(cmbPixelFormat.Items(cmbPixelFormat.SelectedIndex), RenraRia.Dialog.Routinen.ListBasics.ColorListItem)

                    ' An empty SelectedForeColor marks an item that received no colours in the
                    ' PixelFormat setter, so the combo goes back to window colours.
                    If .SelectedForeColor.IsEmpty = True Then
                        cmbPixelFormat.BackColor = SystemColors.Window
                        Me.cmbPixelFormat.ForeColor = Color.Black
                        Me.cmbPixelFormat.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.LowerRight
                    Else
                        cmbPixelFormat.BackColor = .SelectedBackColor
                        cmbPixelFormat.ForeColor = .SelectedForeColor

                        ' Light foregrounds get the upper-left 3D direction. Color.Yellow has
                        ' brightness (1+0)/2 = 0.5, so it gets UpperLeft; darker colours below 0.5
                        ' get direction value 2.
                        If .SelectedForeColor.GetBrightness >= 0.5F Then
                            Me.cmbPixelFormat.Text3D = RenraRia.Dialog.Routinen.Graphics.Text3DDirection.UpperLeft
                        Else
                            Me.cmbPixelFormat.Text3D = CType(2, RenraRia.Dialog.Routinen.Graphics.Text3DDirection)
                        End If
                    End If

                End With

        End Select

        ' Invalidate followed by Update repaints the combo at once, so the new colours show
        ' without waiting for the next paint cycle.
        cmbPixelFormat.Invalidate()
        cmbPixelFormat.Update()

    End Sub

#End Region

#End Region

End Class
