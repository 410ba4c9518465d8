Imports System.IO
Imports RenraRia.Picture
Imports RenraRia.Picture.ColorProfile
Imports RenraRia.Picture.JPEG

Partial Public Class dlgPictureSaveFormat
	Inherits Form

#Region "Constructors"

	''' <summary>
	''' Sets up the dialog for saving an existing Picture under a new extension. The argument checks
	''' run only after InitializeComponent and InitializeControls, so the controls already exist
	''' when one of them throws. The lowered extension then picks the single Fill method that
	''' prepares its tab.
	''' </summary>
	Public Sub New(FileName As String,
	               Picture As Picture,
	               NewExtension As String,
	               Optional ByVal UseExifUTF8 As Boolean = False)
		InitializeComponent()

		' Stored before any Fill method runs, so the flag is in place for every later save call.
		_UseExifUTF8 = UseExifUTF8

		HelpProvider.HelpNamespace = AppFunctions.HelpProvider()

		If Picture.HasICC = False Then
			chkICCCopy.Enabled = False
		End If

		InitializeControls()

		If (String.IsNullOrEmpty(FileName)) Then
			Throw New ArgumentNullException("FileName", "The file name is empty.")
		End If

		If (String.IsNullOrEmpty(NewExtension)) Then
			Throw New ArgumentNullException("NewExtension", "The extension is empty.")
		End If

		If (Picture Is Nothing) Then
			Throw New ArgumentNullException("Picture", "The picture is missing.")
		End If

		' Only the extension of the given path is replaced, so "img.png" with NewExtension ".jpg"
		' becomes "img.jpg" in the same folder.
		_FileName = Path.ChangeExtension(FileName, NewExtension)
		' Lowered so that Select Case below and Save match regardless of case: ".JPG" becomes
		' ".jpg" and lands in the JPEG branch.
		_NewExtension = NewExtension.ToLower
		_Picture = Picture

		' In this file-based path the PPM tab is taken out of the tab control, so the user cannot
		' switch to it.
		tbcParameter.TabPages.Remove(tabPPM)

		' The sub-format pickers for MPO/JPS/SSI, PNS and the JPEG XR variants are hidden here, so
		' the user cannot choose a sub-format in this path.
		cmbJPEGSubFormat.Visible = False
		cmbJXRSubFormat.Visible = False
		cmbPNGSubFormat.Visible = False
		labJPEGSubFormat.Visible = False
		labPNGSubFormat.Visible = False
		labJXRSubFormat.Visible = False

		' Each Fill method disables the tabs of the other formats and selects its own, leaving one
		' tab to work with.
		Select Case _NewExtension
			Case ".jpg", ".jpeg", ".jpe", ".jif"
				FillJPEG()
			Case ".tif"
				FillTIFF()
			Case ".png"
				FillPNG()
			Case ".webp"
				FillWebP()
			Case ".jxr", ".wdp", ".hdp"
				FillJPEGXR()
			Case ".bmp"
				FillBMP()
			Case ".pnm"
				FillRest()
			Case ".pnm"
				If SavePPM(Nothing, Nothing, True) Then
					Me.DialogResult = DialogResult.OK
				Else
					Me.DialogResult = DialogResult.None
				End If

				Me.Close()
			Case ".pcx"
				FillPCX()
			Case Else
				Try
					' The Finally block closes the form first, then the ArgumentException leaves
					' the constructor and reaches the caller.
					Throw New ArgumentException("File type not supported - " + NewExtension, NameOf(NewExtension))
				Finally
					Me.Close()
				End Try

		End Select
	End Sub

	''' <summary>
	''' Sets up the dialog as a pure format picker without a file: the flags only decide which
	''' metadata and transparency boxes start checked. When an INI is given, the choices persist
	''' between sessions. _NewExtension stays Nothing here, so Extension falls back to the selected
	''' tab.
	''' </summary>
	Public Sub New(HasFileIPTC As Boolean,
	               HasFileEXIF As Boolean,
	               HasFileXMP As Boolean,
	               HasFileMPOFullHDThumbIFD As Boolean,
	               HasAlpha As Boolean,
	               Optional ByVal INI As INI.FileBase = Nothing,
	               Optional ByVal UseExifUTF8 As Boolean = False)
		InitializeComponent()

		_UseExifUTF8 = UseExifUTF8

		HelpProvider.HelpNamespace = AppFunctions.HelpProvider()

		InitializeControls()

		' The three items are removed from the highest index down. Removing index 1 first would
		' shift the old items 3 and 4 down to 2 and 3, and the later RemoveAt calls would hit the
		' wrong entries.
		If JPEGCodec = eJPEGCodec.JPEGTurbo Then
			With cmbJPEGSubSampling
				Try
					.BeginUpdate()

					With .Items
						.RemoveAt(4)
						.RemoveAt(3)
						.RemoveAt(1)
					End With
				Finally
					.EndUpdate()
				End Try
			End With
		End If

		' The form shrinks by the height of the scale group before the group is hidden, so no
		' empty gap is left where it was.
		Me.Height = Me.Height - grpScale.Height
		grpScale.Visible = False
		grpScale.Enabled = False

		cmbJPEGSubFormat.SelectedIndex = 0
		cmbPNGSubFormat.SelectedIndex = 0
		cmbJXRSubFormat.SelectedIndex = 0

		cmbJPEGSubSampling.SelectedIndex = 0
		cmbBMPSubSampling.SelectedIndex = 0
		cmbBMPCompression.SelectedIndex = 0
		cmbTIFFCompression.SelectedIndex = 0
		cmbWebPCompression.SelectedIndex = 0
		cmbJXRCompression.SelectedIndex = 0

		' PCX is the only format that starts at its second entry; FillPCX uses the same index.
		cmbPCXCompression.SelectedIndex = 1

		' Every transparency box is enabled here whatever the source holds; only the checked state
		' follows HasAlpha.
		chkTIFFTransparency.Enabled = True
		chkPNGTransparency.Enabled = True
		chkWebPTransparency.Enabled = True
		chkJXRTransparency.Enabled = True
		chkPCXTransparency.Enabled = True
		chkBMPTransparency.Enabled = True

		chkTIFFTransparency.Checked = HasAlpha
		chkPNGTransparency.Checked = HasAlpha
		chkWebPTransparency.Checked = HasAlpha
		chkJXRTransparency.Checked = HasAlpha
		chkPCXTransparency.Checked = HasAlpha
		chkBMPTransparency.Checked = HasAlpha

		' With EXIF the EXIF-embedded thumbnails are preselected, and without it the formats' own
		' thumbnails are. chkJXRThumbnail ends up checked in both branches.
		If HasFileEXIF Then
			chkJPEGExif.Checked = True
			chkJPEGEXIFThumbnail.Checked = True
			chkTIFFExif.Checked = True
			chkTIFFEXIFThumb.Checked = True
			chkPNGExif.Checked = True
			cmbPNGFormatExif.SelectedIndex = 0
			chkWebPExif.Checked = True
			chkWebPExifThumbnail.Checked = True
			chkJXRExif.Checked = True
			chkJXRThumbnail.Checked = True
		Else
			chkJPEGThumbnail.Checked = True
			chkTIFFTiffThumb.Checked = True
			chkJXRThumbnail.Checked = True
		End If

		If HasFileMPOFullHDThumbIFD Then
			chkJPEGMPOFullHDThumb.Checked = True
		End If

		' Having IPTC also checks the WebP XMP box, the same rule FillWebP applies.
		If HasFileIPTC Then
			chkJPEGIPTC.Checked = True
			chkTIFFIPTC.Checked = True
			chkPNGIPTC.Checked = True
			cmbPNGFormatIPTC.SelectedIndex = 0
			chkWebPIPTC.Checked = True
			chkWebPXMP.Checked = True
			chkJXRIPTC.Checked = True
		End If

		If HasFileXMP Then
			chkJPEGXMP.Checked = True
			chkTIFFXMP.Checked = True
			chkPNGXMP.Checked = True
			chkWebPXMP.Checked = True
			chkJXRXMP.Checked = True
		End If

		Dim Size As Size = Me.Size

		' The INI wiring runs only when an INI is passed; without it _WinInit stays Nothing and
		' OnFormClosing writes nothing.
		If Not INI Is Nothing Then
			_WinInit = New RenraRia.Initialization.InitClasses(Me, INI, "", Nothing)

			Dim Init As RenraRia.Initialization.InitClasses = _WinInit

			With Init.PropertySection
				' Restores the last selected tab from a key named after the tab control, with 0 as
				' the default.
				tbcParameter.SelectedIndex = .KeyExt(tbcParameter.Name, 0)
			End With

			Init.Add(cmbJPEGSubFormat)
			Init.Add(cmbPNGSubFormat)
			Init.Add(cmbJXRSubFormat)
			Init.Add(cmbJPEGSubSampling)
			Init.Add(cmbBMPSubSampling)
			Init.Add(cmbTIFFCompression)
			Init.Add(cmbWebPCompression)
			Init.Add(cmbJXRCompression)
			Init.Add(cmbPCXCompression)
			Init.Add(cmbBMPCompression)

			' Checkboxes are registered only when the matching flag is set. Boxes that are not
			' registered keep the defaults set above, so a stored checkmark is applied only where
			' the source really holds that data.
			If HasAlpha Then
				Init.Add(chkTIFFTransparency)
				Init.Add(chkPNGTransparency)
				Init.Add(chkWebPTransparency)
				Init.Add(chkJXRTransparency)
				Init.Add(chkPCXTransparency)
				Init.Add(chkBMPTransparency)
			End If

			If HasFileEXIF Then
				Init.Add(chkJPEGExif)
				Init.Add(chkJPEGEXIFThumbnail)
				Init.Add(chkTIFFExif)
				Init.Add(chkTIFFEXIFThumb)
				Init.Add(chkPNGExif)
				Init.Add(cmbPNGFormatExif)
				Init.Add(chkWebPExif)
				Init.Add(chkWebPExifThumbnail)
				Init.Add(chkJXRExif)
				Init.Add(chkJXRThumbnail)
			Else
				Init.Add(chkJPEGThumbnail)
				Init.Add(chkTIFFTiffThumb)
				Init.Add(chkJXRThumbnail)
			End If

			If HasFileMPOFullHDThumbIFD Then
				Init.Add(chkJPEGMPOFullHDThumb)
			End If

			If HasFileIPTC Then
				Init.Add(chkJPEGIPTC)
				Init.Add(chkTIFFIPTC)
				Init.Add(chkPNGIPTC)
				Init.Add(cmbPNGFormatIPTC)
				Init.Add(chkWebPIPTC)
				Init.Add(chkWebPXMP)
				Init.Add(chkJXRIPTC)
			End If

			If HasFileXMP Then
				Init.Add(chkJPEGXMP)
				Init.Add(chkTIFFXMP)
				Init.Add(chkPNGXMP)
				Init.Add(chkWebPXMP)
				Init.Add(chkJXRXMP)
			End If

			' Runs after every Add, so the stored values override the defaults set earlier in this
			' constructor.
			Init.Load()
		End If

		_FormatDialog = True
	End Sub

	''' <summary>
	''' Sets up the dialog for saving colour-managed bitmap data. Picture may be Nothing here: every
	''' Fill method checks _Picture before use, and FillBMP falls back to _BitmapData. ICC copying
	''' is always disabled in this path.
	''' </summary>
	Public Sub New(FileName As String,
	               BitmapData As CMS.CMSBitmapData,
	               Picture As Picture,
	               NewExtension As String,
	               Optional ByVal NewTags() As IFDTag = Nothing,
	               Optional ByVal UseExifUTF8 As Boolean = False)
		InitializeComponent()

		_UseExifUTF8 = UseExifUTF8

		_NewTags = NewTags
		' Missing tags become an empty array, so later code gets an array even when the caller
		' passed none.
		If _NewTags Is Nothing Then _NewTags = {}

		HelpProvider.HelpNamespace = AppFunctions.HelpProvider()

		chkICCCopy.Enabled = False

		InitializeControls()

		If (String.IsNullOrEmpty(FileName)) Then
			Throw New ArgumentNullException("FileName", "The file name is empty.")
		End If

		If (String.IsNullOrEmpty(NewExtension)) Then
			Throw New ArgumentNullException("NewExtension", "The extension is empty.")
		End If

		If (BitmapData Is Nothing) Then
			Throw New ArgumentNullException("BitmapData", "The bitmap data is missing.")
		End If

		_BitmapData = BitmapData
		_FileName = Path.ChangeExtension(FileName, NewExtension)
		_NewExtension = NewExtension.ToLower
		_Picture = Picture

		tbcParameter.TabPages.Remove(tabPPM)

		cmbJPEGSubFormat.Visible = False
		cmbJXRSubFormat.Visible = False
		cmbPNGSubFormat.Visible = False
		labJPEGSubFormat.Visible = False
		labPNGSubFormat.Visible = False
		labJXRSubFormat.Visible = False

		Select Case _NewExtension
			Case ".jpg", ".jpeg", ".jpe", ".jif"
				FillJPEG()
			Case ".tif"
				FillTIFF()
			Case ".png"
				FillPNG()
			Case ".webp"
				FillWebP()
			Case ".jxr", ".wdp", ".hdp"
				FillJPEGXR()
			Case ".bmp"
				FillBMP()
			Case ".pnm"
				FillRest()
			Case ".pnm"
				If SavePPM(Nothing, Nothing, True) Then
					Me.DialogResult = DialogResult.OK
				Else
					Me.DialogResult = DialogResult.None
				End If

				Me.Close()
			Case ".pcx"
				FillPCX()
			Case Else
				Try
					Throw New ArgumentException("File type not supported - " + NewExtension, NameOf(NewExtension))
				Finally
					Me.Close()
				End Try
		End Select
	End Sub

#End Region

End Class
