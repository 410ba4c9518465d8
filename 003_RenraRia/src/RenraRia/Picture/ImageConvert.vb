' Turns a loaded Picture into a new Picture of another format (JPEG and its MPO, JPS and SSI
' stereo forms, TIFF, PNG or PNS, WebP, JPEG XR, BMP, PPM, PCX), carrying over Exif, IPTC, XMP,
' ICC profile, thumbnails and DPI as a parameter object asks. Each Param class keeps its choices
' as bits of one ParamFlags value plus a few fields, can be written to and read back from a
' separator-joined parameter string, and its Convert override passes itself to the matching
' Convert2 function. Each Convert2 function that checks its input returns Nothing for a missing
' source, then gets the left bitmap, and for 3D sources the right one, through SplitImage or
' ScaleBitmap depending on the Sizeable bit, encodes it, and copies metadata section by section,
' adjusting Exif sizes and XMP for sources tagged as rotated. ResourceHelper supplies the
' localized warning texts that the JPEG XR and PCX paths show before converting, falling back to
' built-in texts when no language resource section is found.
Imports System.Xml
Imports RenraRia.Misc
Imports RenraRia.MessageBox
Imports RenraRia.Picture
Imports RenraRia.Picture.XMP
Imports RenraRia.Types

Namespace RenraRia.Picture
	Partial Public Module ImageConvert

#Region "Helper Class and methods"

		Partial Public Class ResourceHelper : Implements RenraRia.Localization.ILocalizationResource

			'
			' Returns the Class name the Help Resources are stored in
			'
			Private Function GetResourceClassName() As String Implements Localization.ILocalizationResource.GetResourceClassName
				' The name is FixedTexts.ProgData; it is also the section key passed to
				' LoadResourceDataSection when texts are loaded at type load.
				Return _ResourceClassName
			End Function

			'
			' Returns the locally supported Cultures
			'
			Private Function GetLocalCultureNames() As String() Implements Localization.ILocalizationResource.GetLocalCultureNames
				' Only these two cultures have built-in texts; any other culture falls to the
				' default set in GetLocalResources.
				Return New String() {FixedTexts.CultureDe, FixedTexts.CultureDefault}
			End Function

			'
			' Gets the current Culture for the Help Resources
			'
			Private Function GetCurrentCultureName() As String Implements Localization.ILocalizationResource.GetCurrentCultureName
				' A culture stored earlier wins; before one is stored, the application culture
				' decides: a name starting with FixedTexts.CultureDe maps to CultureDe, anything
				' else to CultureDefault.
				Return If(_CurrentCultureName, If(My.Application.Culture.Name.StartsWith(FixedTexts.CultureDe), FixedTexts.CultureDe, FixedTexts.CultureDefault))
			End Function

			''' <summary>
			''' Switches the texts to culture lc. A resource section found for lc is parsed with the
			''' built-in texts as fallbacks, and only a non-null result records lc as current. With
			''' no localization base, no section or a failed parse, the built-in texts are used and
			''' GetLocalResources writes CultureDe or CultureDefault into _CurrentCultureName
			''' through its ByRef argument, so the stored name can differ from lc: for example, lc
			''' "fr-FR" with no section ends as CultureDefault.
			''' </summary>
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

			'
			' Returns the names of the local Resources and their Values
			' If no Resources are loaded, the Resources of the current Culture will be returned
			'
			Private Function GetCultureData(Culture As String, ByRef Names() As String, ByRef Values() As String) As Boolean Implements Localization.ILocalizationResource.GetCultureData
				' Culture is not consulted; names always come from the enum, in the same order as
				' the values.
				Names = System.Enum.GetNames(GetType(ResourceIndex))
				'Return default or the German language
				If (_Resources Is Nothing) Then
					' Nothing loaded yet: the built-in texts for the effective culture are built,
					' and passing Nothing as Version discards the culture name GetLocalResources
					' reports.
					Dim Version As String = GetCurrentCultureName()
					Values = GetLocalResources(Version, Nothing)
				Else
					' A copy is handed out so callers editing Values cannot change the shared
					' _Resources array.
					Values = DirectCast(_Resources.Clone, String())
				End If
				Return True
			End Function

			'
			' Sets the Text of a specific local Culture's Resource values
			'
			Private Function SetCultureData(Culture As String, Names() As String, Values() As String) As Boolean Implements Localization.ILocalizationResource.SetCultureData
				Dim AllNames As String() = System.Enum.GetNames(GetType(ResourceIndex))
				Dim Res As ResourceIndex
				' Starts from the built-in texts of Culture, so any resource not named in Names
				' keeps its default.
				Dim NewVals As String() = GetLocalResources(Culture, Nothing)

				' Names and Values are paired by position; a name that does not parse as a
				' ResourceIndex member is skipped. For example, Names {"MsgTitleICCProfile"}
				' replaces only entry 1 and leaves the other five as built in.
				For I As Integer = 0 To Names.GetUpperBound(0)
					If (System.Enum.TryParse(Names(I), Res) = True) Then
						' The enum value doubles as the array index, which holds because the
						' members are numbered 0 to 5 in the order GetLocalResources fills the
						' array.
						NewVals(Res) = Values(I)
					End If
				Next

				'Set Current Culture
				_CurrentCultureName = Culture
				'Set Texts
				_Resources = NewVals

				Return True
			End Function

			'Make Helper as Legacy Resources
			Private Shared ReadOnly _ResourceClassName As String = FixedTexts.ProgData

			'Load Resource data
			Private Shared WithEvents _LocalizationBase As Localization.LanguageResourceBase
			''' <summary>
			''' Runs during shared initialization, before the declaration of _CurrentCultureName is
			''' reached; that declaration has no initializer, so the culture name set inside
			''' InitLegacyResourceData is kept.
			''' </summary>
			Private Shared _Resources() As String = InitLegacyResourceData()
			Private Shared _CurrentCultureName As String

			''' <summary>
			''' Fills the text array at type load. With a localization base and a resource section
			''' for the application culture, texts come from that section with built-in fallbacks
			''' and the full culture name is stored; otherwise the built-in texts are returned and
			''' the ByRef argument stores CultureDe or CultureDefault as the current name.
			''' </summary>
			Private Shared Function InitLegacyResourceData() As String()
				_LocalizationBase = Localization.LocalizationBase.LanguageResource
				Dim CurrentCulture As String = My.Application.Culture.Name
				If (_LocalizationBase IsNot Nothing) Then
					Dim MySection As INI.Section = _LocalizationBase.LoadResourceDataSection(CurrentCulture, _ResourceClassName)
					'Load the Resource section of the current Culture
					If (MySection IsNot Nothing) Then
						_CurrentCultureName = CurrentCulture
						'Load Resource data from the Section
						Return Localization.LanguageResourceBase.LoadLocalizationFromSection(
							MySection, System.Enum.GetNames(GetType(ResourceIndex)),
							GetLocalResources(CurrentCulture, Nothing))
					End If
				End If
				'Last Call: Load Defaults from Code
				Return GetLocalResources(CurrentCulture, _CurrentCultureName)
			End Function

			''' <summary>
			''' Picks built-in texts by the first two letters of CultureInfo; both branches return
			''' the six texts in ResourceIndex order and differ only in the culture name written to
			''' Version. Left takes a shorter string whole and gives an empty string for Nothing, so
			''' both cases land in the default branch.
			''' </summary>
			Public Shared Function GetLocalResources(CultureInfo As String, ByRef Version As String) As String()
				Select Case Left(CultureInfo, 2)
					Case FixedTexts.ISO2LetterCodeDe
						Version = FixedTexts.CultureDe
						Return New String() {
									FixedTexts.JPEGXRICCProfileIsInUse,
									FixedTexts.TitleICCProfile,
									FixedTexts.PCXTransparencyWarning,
									FixedTexts.TitleTransparencyWarning,
									FixedTexts.PCXNoCompressionWarning,
									FixedTexts.TitleNoCompressionWarning}
					Case Else
						Version = FixedTexts.CultureDefault
						Return New String() {
									FixedTexts.JPEGXRICCProfileIsInUse,
									FixedTexts.TitleICCProfile,
									FixedTexts.PCXTransparencyWarning,
									FixedTexts.TitleTransparencyWarning,
									FixedTexts.PCXNoCompressionWarning,
									FixedTexts.TitleNoCompressionWarning}
				End Select
			End Function

			''' <summary>
			''' No bounds check: Index must be a ResourceIndex member, all of which fall inside the
			''' six-entry built-in arrays.
			''' </summary>
			Public Shared Function Resource(Index As ResourceIndex) As String
				Return _Resources(Index)
			End Function

			Public Shared Function ResourceNames() As String()
				Return System.Enum.GetNames(GetType(ResourceIndex))
			End Function

			''' <summary>
			''' Member values are positions in _Resources; adding a text needs a new member here and
			''' a matching entry, at the same position, in both GetLocalResources branches.
			''' </summary>
			Public Enum ResourceIndex As Integer
				MsgJXRICCWarning = 0
				MsgTitleICCProfile = 1
				MsgPCXTransparencyWarning = 2
				MsgTitleTransparencyWarning = 3
				MsgPCXNoCompressionWarning = 4
				MsgTitleNoCompressionWarning = 5
			End Enum

		End Class

#End Region

#Region "Convert Parameter"

		''' <summary>
		''' Each member is one bit, so options combine with Or and are tested with And against zero;
		''' every Param class stores its state in one such value, and the trailing comments name the
		''' classes that use a bit.
		''' </summary>
		<Flags()> Public Enum ParamFlags As Integer
			[None] = 0
			Sizeable = 1               'ParamStandard
			UseQuality = 2
			IsLossLess = 4
			OriginalICC = 8
			UseExif = 16
			UseIPTCIIM = 32
			UseXMP = 64
			UseExifThumbnail = 128
			UseJPEGThumbnail = 256
			UseMPOThumbnailVGA = 512
			UseMPOThumbnailHD = 1024
			UseCompression = 2048
			UseTiffThumbnail = 4096
			UseTransparency = 8192
			UseExifXMP = 16384
			UseIPTCXMP = 32768
			UseWebPDPI = 65536         'ParamWebP
			UseJPEGXRThumbnail = 131072 'ParamJPEGXR
			HideJPEGXRICCWarning = 262144 'ParamJPEGXR
			UseTransparencyWarning = 524288 'ParamPCX | ParamBMP
			UseNoCompressionWarning = 1048576 'ParamPCX
			''' <summary>
			''' &amp;HFFFFFFFF is the Integer -1, with every bit set.
			''' </summary>
			All = &HFFFFFFFF
		End Enum

		Partial Public MustInherit Class ParamStandard

			''' <summary>
			''' Used by every derived class; it leaves _Flags at None, so the derived constructor or
			''' DefaultParam decides which bits start set.
			''' </summary>
			Protected Sub New()
			End Sub

			''' <summary>
			''' Starts with only Sizeable set; the Boolean argument itself is not read.
			''' </summary>
			Public Sub New(otherway As Boolean)
				_Flags = ParamFlags.Sizeable
			End Sub

			''' <summary>
			''' Target size for ScaleBitmap, used only when the Sizeable bit is set; the parameter
			''' string stores it as width, then height.
			''' </summary>
			Public Size As Size
			Protected _Extension As String = String.Empty
			Public ImageType As Type
			Protected _Flags As ParamFlags
			''' <summary>
			''' Overridable so a format can pin the ICC choice; ParamPCX ignores writes to it.
			''' </summary>
			Public Overridable Property CopyICCProfile() As Boolean
				Get
					Return ((_Flags And ParamFlags.OriginalICC) <> 0)
				End Get
				Set(value As Boolean)
					' Each Boolean property in these classes follows this pattern: True sets its
					' bit with Or, False clears it with And Not, and all other bits stay
					' untouched.
					Select Case value
						Case True
							_Flags = _Flags Or ParamFlags.OriginalICC
						Case False
							_Flags = _Flags And Not ParamFlags.OriginalICC
					End Select
				End Set
			End Property
			Public Overridable Property Sizeable() As Boolean
				Get
					Return ((_Flags And ParamFlags.Sizeable) <> 0)
				End Get
				Set(value As Boolean)
					Select Case value
						Case False
							_Flags = _Flags And Not ParamFlags.Sizeable
						Case True
							_Flags = _Flags Or ParamFlags.Sizeable
					End Select
				End Set
			End Property
			Public Overridable ReadOnly Property Flags() As ParamFlags
				Get
					Return _Flags
				End Get
			End Property
			Public Overridable Property ParamString() As String
				Get
					' Base layout: type name, extension, flags as an integer, width and height,
					' joined by ParamSep. Subclasses append their own fields after these five; a
					' ParamJPEG, for example, adds quality and the subsampling number.
					Return ImageType.ToString & ParamSep & Extension & ParamSep & _Flags & ParamSep & Size.Width & ParamSep & Size.Height
				End Get
				Set(value As String)
					' Errors while splitting are swallowed, so a malformed string leaves any field
					' not yet assigned at its prior value.
					Try
						SplitParamString(value, 0)
					Catch
					End Try
				End Set
			End Property

			''' <summary>
			''' Builds the matching Param subclass from a parameter string: the text before the
			''' first comma is parsed as a Type name, the subclass is chosen from it, and the whole
			''' string is then fed to that subclass's ParamString setter. Empty or whitespace input
			''' returns Nothing, as does any type not listed below, PCX included.
			''' </summary>
			Public Shared Function FromString(ParamStr As String) As ParamStandard

				If String.IsNullOrWhiteSpace(ParamStr) Then Return Nothing
				Dim EndIndex As Integer = ParamStr.IndexOf(","c)
				' With no comma, the whole string is taken as the type name.
				If (EndIndex = -1) Then EndIndex = ParamStr.Length
				Dim ImgType As Type
				' A name that Enum.Parse rejects is swallowed, leaving ImgType at its default
				' value for the Select below.
				Try
					ImgType = CType([Enum].Parse(GetType(Type), ParamStr.Substring(0, EndIndex)), Type)
				Catch
				End Try
				Dim Res As ParamStandard
				Select Case ImgType
					' All four JPEG-based types share ParamJPEG; Convert2JPEG later picks the
					' actual output kind from the extension.
					Case Type.JPEG, Type.MPO, Type.JPS, Type.SSI
						Res = New ParamJPEG
					Case Type.TIFF
						Res = New ParamTIFF
					Case Type.PNG, Type.PNS
						Res = New ParamPNG
					Case Type.WEBP
						Res = New ParamWebP
					Case Type.JPEGXR
						Res = New ParamJPEGXR
					Case Type.BMP
						Res = New ParamBMP
					Case Type.PPM
						Res = New ParamPPM
					Case Else
						Return Nothing
				End Select
				' Virtual call: the subclass setter parses the base fields and its own trailing
				' fields.
				Res.ParamString = ParamStr
				Return Res

			End Function

			''' <summary>
			''' Base placeholder returning Nothing; the format classes override it to call their
			''' Convert2 function with themselves as parameters.
			''' </summary>
			Public Overridable Function Convert(hPic As Picture) As Picture
				Return Nothing
			End Function

			Public Overridable Property Extension() As String
				Get
					Return _Extension
				End Get
				Set(value As String)
					_Extension = value
				End Set
			End Property

			''' <summary>
			''' Extension to use for a source that is or is not 3D; the base ignores Is3D, while
			''' ParamJPEG and ParamPNG return the plain 2D extension for a non-3D source.
			''' </summary>
			Public Overridable ReadOnly Property Extension(Is3D As Boolean) As String
				Get
					Return _Extension
				End Get
			End Property

			#Region "Inner Classes"

			Protected Delegate Function ConvertHandler(hPic As Picture, Param As ParamStandard) As Picture

			#End Region

		End Class

		''' <summary>
		''' JPEG options, also used for MPO, JPS and SSI output; quality and subsampling follow the
		''' base fields in the parameter string.
		''' </summary>
		Public Class ParamJPEG : Inherits ParamStandard
			Public Quality As Integer = 97
			''' <summary>
			''' Defaults to 4:2:2, but Convert2JPEG replaces it with 4:4:4 when the internal codec
			''' is active.
			''' </summary>
			Public SubSampling As SubSampling = SubSampling.Sampling_4_2_2

			Public Sub New()
				' Only UseQuality is set here; Sizeable stays off, because the protected base
				' constructor leaves the flags at None.
				_Flags = ParamFlags.UseQuality
			End Sub

			Public Property UseExif() As Boolean
				Get
					Return ((_Flags And ParamFlags.UseExif) <> 0)
				End Get
				Set(value As Boolean)
					Select Case value
						Case True
							_Flags = _Flags Or ParamFlags.UseExif
						Case False
							_Flags = _Flags And Not ParamFlags.UseExif
					End Select
				End Set
			End Property

			Public Property UseIPTCIIM() As Boolean
				Get
					Return ((_Flags And ParamFlags.UseIPTCIIM) <> 0)
				End Get
				Set(value As Boolean)
					Select Case value
						Case True
							_Flags = _Flags Or ParamFlags.UseIPTCIIM
						Case False
							_Flags = _Flags And Not ParamFlags.UseIPTCIIM
					End Select
				End Set
			End Property

			Public Property UseXMP() As Boolean
				Get
					Return ((_Flags And ParamFlags.UseXMP) <> 0)
				End Get
				Set(value As Boolean)
					Select Case value
						Case True
							_Flags = _Flags Or ParamFlags.UseXMP
						Case False
							_Flags = _Flags And Not ParamFlags.UseXMP
					End Select
				End Set
			End Property

			Public Property UseExifThumbnail() As Boolean
				Get
					Return ((_Flags And ParamFlags.UseExifThumbnail) <> 0)
				End Get
				Set(value As Boolean)
					Select Case value
						Case True
							_Flags = _Flags Or ParamFlags.UseExifThumbnail
						Case False
							_Flags = _Flags And Not ParamFlags.UseExifThumbnail
					End Select
				End Set
			End Property

			Public Property UseJPEGThumbnail() As Boolean
				Get
					Return ((_Flags And ParamFlags.UseJPEGThumbnail) <> 0)
				End Get
				Set(value As Boolean)
					Select Case value
						Case True
							_Flags = _Flags Or ParamFlags.UseJPEGThumbnail
						Case False
							_Flags = _Flags And Not ParamFlags.UseJPEGThumbnail
					End Select
				End Set
			End Property

			Public Property UseMPOThumbnailVGA() As Boolean
				Get
					Return ((_Flags And ParamFlags.UseMPOThumbnailVGA) <> 0)
				End Get
				Set(value As Boolean)
					Select Case value
						Case True
							_Flags = _Flags Or ParamFlags.UseMPOThumbnailVGA
						Case False
							_Flags = _Flags And Not ParamFlags.UseMPOThumbnailVGA
					End Select
				End Set
			End Property

			Public Property UseMPOThumbnailHD() As Boolean
				Get
					Return ((_Flags And ParamFlags.UseMPOThumbnailHD) <> 0)
				End Get
				Set(value As Boolean)
					Select Case value
						Case True
							_Flags = _Flags Or ParamFlags.UseMPOThumbnailHD
						Case False
							_Flags = _Flags And Not ParamFlags.UseMPOThumbnailHD
					End Select
				End Set
			End Property

			Public Overrides Property ParamString() As String
				Get
					' Subsampling is written as its integer value and read back through CByte, so
					' its enum values must fit in 0 to 255.
					Return ImageType.ToString & ParamSep & Extension & ParamSep & _Flags & ParamSep & Size.Width &
							ParamSep & Size.Height & ParamSep &
							Quality.ToString & ParamSep & CInt(SubSampling)
				End Get
				Set(value As String)
					Dim Index As Integer = 0
					Try
						' Quality and subsampling are read at Index and Index + 1 of the array
						' SplitParamString returns; an exception at the first read leaves both
						' fields unchanged.
						Dim p() As String = SplitParamString(value, Index)
						Quality = CInt(p(Index))
						SubSampling = CType(CByte(p(Index + 1)), SubSampling)
					Catch exp As ArgumentNullException

					Catch ex As Exception

					End Try
				End Set
			End Property

			Public Overrides Function Convert(hPic As Picture) As Picture
				Return Convert2JPEG(hPic, Me)
			End Function

			''' <summary>
			''' Replaces the constructor flags wholesale with quality plus Exif, IPTC, XMP and the
			''' Exif thumbnail, and sets the plain JPEG extension and type; Sizeable stays off, so
			''' the picture keeps its own size.
			''' </summary>
			Public Shared Function DefaultParam() As ParamJPEG
				Dim DefParam As New ParamJPEG
				DefParam._Flags = ParamFlags.UseQuality Or ParamFlags.UseExif Or
										 ParamFlags.UseIPTCIIM Or ParamFlags.UseXMP Or ParamFlags.UseExifThumbnail
				With DefParam
					.Extension = FixedTexts.JPEGExtension
					.ImageType = Type.JPEG
				End With
				Return DefParam
			End Function

			''' <summary>
			''' A 3D source keeps the configured extension, such as MPO or JPS; a 2D source always
			''' gets the plain JPEG extension, so Convert2JPEG does not build a stereo file from a
			''' single image.
			''' </summary>
			Public Overloads Overrides ReadOnly Property Extension(Is3D As Boolean) As String
				Get
					If Is3D Then
						With Me
							Return ._Extension
						End With
					Else
						Return FixedTexts.JPEGExtension
					End If
				End Get
			End Property
		End Class

		''' <summary>
		''' TIFF options; the Compression property drives the UseCompression and UseQuality bits,
		''' and Quality matters only for the two JPEG compressions.
		''' </summary>
		Public Class ParamTIFF : Inherits ParamStandard

			Public Sub New()
				' Sets the field, not the property, so the flags stay as the base constructor left
				' them.
				_Compression = Tiff.Compression.UnCompressed
			End Sub

			Public Quality As Integer = 97
			Private _Compression As Tiff.Compression
			Public Property Compression As Tiff.Compression
				Get
					Return _Compression
				End Get
				Set(value As Tiff.Compression)
					' Keeps the bits in step with the mode: uncompressed clears both, the two JPEG
					' modes set both, and any other mode, such as LZW or RLE, sets UseCompression
					' and clears UseQuality.
					_Compression = value
					Select Case value
						Case Tiff.Compression.UnCompressed
							' Not binds tighter than And, so this clears both bits.
							_Flags = _Flags And Not ParamFlags.UseCompression And Not ParamFlags.UseQuality
						Case Tiff.Compression.JPEG_444, Tiff.Compression.JPEG_420
							_Flags = _Flags Or ParamFlags.UseCompression Or ParamFlags.UseQuality
						Case Else
							_Flags = (_Flags Or ParamFlags.UseCompression) And Not ParamFlags.UseQuality
					End Select
				End Set
			End Property

			Public Property UseExif() As Boolean
				Get
					Return ((_Flags And ParamFlags.UseExif) <> 0)
				End Get
				Set(value As Boolean)
					Select Case value
						Case True
							_Flags = _Flags Or ParamFlags.UseExif
						Case False
							_Flags = _Flags And Not ParamFlags.UseExif
					End Select
				End Set
			End Property

			Public Property UseIPTCIIM() As Boolean
				Get
					Return ((_Flags And ParamFlags.UseIPTCIIM) <> 0)
				End Get
				Set(value As Boolean)
					Select Case value
						Case True
							_Flags = _Flags Or ParamFlags.UseIPTCIIM
						Case False
							_Flags = _Flags And Not ParamFlags.UseIPTCIIM
					End Select
				End Set
			End Property

			Public Property UseXMP() As Boolean
				Get
					Return ((_Flags And ParamFlags.UseXMP) <> 0)
				End Get
				Set(value As Boolean)
					Select Case value
						Case True
							_Flags = _Flags Or ParamFlags.UseXMP
						Case False
							_Flags = _Flags And Not ParamFlags.UseXMP
					End Select
				End Set
			End Property

			Public Property UseExifThumbnail() As Boolean
				Get
					Return ((_Flags And ParamFlags.UseExifThumbnail) <> 0)
				End Get
				Set(value As Boolean)
					Select Case value
						Case True
							_Flags = _Flags Or ParamFlags.UseExifThumbnail
						Case False
							_Flags = _Flags And Not ParamFlags.UseExifThumbnail
					End Select
				End Set
			End Property

			Public Property UseTiffThumbnail() As Boolean
				Get
					Return ((_Flags And ParamFlags.UseTiffThumbnail) <> 0)
				End Get
				Set(value As Boolean)
					Select Case value
						Case True
							_Flags = _Flags Or ParamFlags.UseTiffThumbnail
						Case False
							_Flags = _Flags And Not ParamFlags.UseTiffThumbnail
					End Select
				End Set
			End Property

			Public Property UseTransparency() As Boolean
				Get
					Return ((_Flags And ParamFlags.UseTransparency) <> 0)
				End Get
				Set(value As Boolean)
					Select Case value
						Case True
							_Flags = _Flags Or ParamFlags.UseTransparency
						Case False
							_Flags = _Flags And Not ParamFlags.UseTransparency
					End Select
				End Set
			End Property

			Public Overrides Property ParamString() As String
				Get
					Return ImageType.ToString & ParamSep & Extension & ParamSep & _Flags & ParamSep & Size.Width & ParamSep & Size.Height &
						   ParamSep & Quality.ToString & ParamSep & _Compression
				End Get
				Set(value As String)
					Dim Index As Integer = 0
					Try
						Dim p() As String = SplitParamString(value, Index)
						Quality = CInt(p(Index))
						' Writes the field directly and bypasses the setter, so the flag bits are
						' not recomputed from this value.
						_Compression = CType(CInt(p(Index + 1)), Tiff.Compression)
					Catch exp As ArgumentNullException

					Catch ex As Exception

					End Try
				End Set
			End Property

			Public Overrides Function Convert(hPic As Picture) As Picture
				Return Convert2TIFF(hPic, Me)
			End Function

			Public Shared Function DefaultParam() As ParamTIFF
				Dim DefParam As New ParamTIFF
				' The defaults leave compression at UnCompressed from the constructor and enable
				' Exif, IPTC, XMP and the Exif thumbnail.
				DefParam._Flags = ParamFlags.UseExif Or ParamFlags.UseIPTCIIM Or ParamFlags.UseXMP Or ParamFlags.UseExifThumbnail
				With DefParam
					.Extension = FixedTexts.TIFFExtension
					.ImageType = Type.TIFF
				End With
				Return DefParam
			End Function

		End Class

		''' <summary>
		''' PNG and PNS options; UseExifXMP and UseIPTCXMP make Convert2PNG turn those blocks into
		''' XMP properties instead of importing them as Exif and IPTC.
		''' </summary>
		Public Class ParamPNG : Inherits ParamStandard

			Public Sub New()
			End Sub

			Public Property UseTransparency() As Boolean
				Get
					Return ((_Flags And ParamFlags.UseTransparency) <> 0)
				End Get
				Set(value As Boolean)
					Select Case value
						Case True
							_Flags = _Flags Or ParamFlags.UseTransparency
						Case False
							_Flags = _Flags And Not ParamFlags.UseTransparency
					End Select
				End Set
			End Property

			Public Property UseExif() As Boolean
				Get
					Return ((_Flags And ParamFlags.UseExif) <> 0)
				End Get
				Set(value As Boolean)
					Select Case value
						Case True
							_Flags = _Flags Or ParamFlags.UseExif
						Case False
							_Flags = _Flags And Not ParamFlags.UseExif
					End Select
				End Set
			End Property

			Public Property UseIPTCIIM() As Boolean
				Get
					Return ((_Flags And ParamFlags.UseIPTCIIM) <> 0)
				End Get
				Set(value As Boolean)
					Select Case value
						Case True
							_Flags = _Flags Or ParamFlags.UseIPTCIIM
						Case False
							_Flags = _Flags And Not ParamFlags.UseIPTCIIM
					End Select
				End Set
			End Property

			Public Property UseXMP() As Boolean
				Get
					Return ((_Flags And ParamFlags.UseXMP) <> 0)
				End Get
				Set(value As Boolean)
					Select Case value
						Case True
							_Flags = _Flags Or ParamFlags.UseXMP
						Case False
							_Flags = _Flags And Not ParamFlags.UseXMP
					End Select
				End Set
			End Property

			Public Property UseExifXMP() As Boolean
				Get
					Return ((_Flags And ParamFlags.UseExifXMP) <> 0)
				End Get
				Set(value As Boolean)
					Select Case value
						Case True
							_Flags = _Flags Or ParamFlags.UseExifXMP
						Case False
							_Flags = _Flags And Not ParamFlags.UseExifXMP
					End Select
				End Set
			End Property

			Public Property UseIPTCXMP() As Boolean
				Get
					Return ((_Flags And ParamFlags.UseIPTCXMP) <> 0)
				End Get
				Set(value As Boolean)
					Select Case value
						Case True
							_Flags = _Flags Or ParamFlags.UseIPTCXMP
						Case False
							_Flags = _Flags And Not ParamFlags.UseIPTCXMP
					End Select
				End Set
			End Property

			Public Overrides Function Convert(hPic As Picture) As Picture
				Return Convert2PNG(hPic, Me)
			End Function

			''' <summary>
			''' The defaults copy Exif, IPTC and XMP, with transparency and the XMP conversions off;
			''' ImageType PNG means a 3D source is written as a plain PNG unless ImageType is set to
			''' PNS.
			''' </summary>
			Public Shared Function DefaultParam() As ParamPNG
				Dim DefParam As New ParamPNG
				DefParam._Flags = ParamFlags.UseExif Or ParamFlags.UseIPTCIIM Or ParamFlags.UseXMP
				With DefParam
					.Extension = FixedTexts.PNGExtension
					.ImageType = Type.PNG
				End With
				Return DefParam
			End Function

			''' <summary>
			''' A 2D source always gets the plain PNG extension; a 3D source keeps the configured
			''' one.
			''' </summary>
			Public Overloads Overrides ReadOnly Property Extension(Is3D As Boolean) As String
				Get
					If Is3D Then
						With Me
							Return ._Extension
						End With
					Else
						Return FixedTexts.PNGExtension
					End If
				End Get
			End Property

		End Class

		''' <summary>
		''' WebP options; with no explicit constructor the flags start at None, and DefaultParam
		''' turns quality mode on.
		''' </summary>
		Public Class ParamWebP : Inherits ParamStandard
			Public Quality As Integer = 97

			Public Property UseTransparency() As Boolean
				Get
					Return ((_Flags And ParamFlags.UseTransparency) <> 0)
				End Get
				Set(value As Boolean)
					Select Case value
						Case True
							_Flags = _Flags Or ParamFlags.UseTransparency
						Case False
							_Flags = _Flags And Not ParamFlags.UseTransparency
					End Select
				End Set
			End Property

			Public Property LossLess() As Boolean
				Get
					Return ((_Flags And ParamFlags.IsLossLess) <> 0)
				End Get
				Set(value As Boolean)
					Select Case value
						Case True
							' Lossless and quality mode exclude each other: turning lossless on
							' clears UseQuality.
							_Flags = (_Flags Or ParamFlags.IsLossLess) And Not ParamFlags.UseQuality
						Case False
							' This parses as (_Flags And Not IsLossLess) Or UseQuality, because Or
							' binds loosest, so turning lossless off turns quality mode back on.
							_Flags = _Flags And Not ParamFlags.IsLossLess Or ParamFlags.UseQuality
					End Select
				End Set
			End Property

			Public Property UseExif() As Boolean
				Get
					Return ((_Flags And ParamFlags.UseExif) <> 0)
				End Get
				Set(value As Boolean)
					Select Case value
						Case True
							_Flags = _Flags Or ParamFlags.UseExif
						Case False
							_Flags = _Flags And Not ParamFlags.UseExif
					End Select
				End Set
			End Property

			Public Property UseIPTCIIM() As Boolean
				Get
					Return ((_Flags And ParamFlags.UseIPTCIIM) <> 0)
				End Get
				Set(value As Boolean)
					Select Case value
						Case True
							_Flags = _Flags Or ParamFlags.UseIPTCIIM
						Case False
							_Flags = _Flags And Not ParamFlags.UseIPTCIIM
					End Select
				End Set
			End Property

			Public Property UseXMP() As Boolean
				Get
					Return ((_Flags And ParamFlags.UseXMP) <> 0)
				End Get
				Set(value As Boolean)
					Select Case value
						Case True
							_Flags = _Flags Or ParamFlags.UseXMP
						Case False
							_Flags = _Flags And Not ParamFlags.UseXMP
					End Select
				End Set
			End Property

			Public Property UseExifThumbnail() As Boolean
				Get
					Return ((_Flags And ParamFlags.UseExifThumbnail) <> 0)
				End Get
				Set(value As Boolean)
					Select Case value
						Case True
							_Flags = _Flags Or ParamFlags.UseExifThumbnail
						Case False
							_Flags = _Flags And Not ParamFlags.UseExifThumbnail
					End Select
				End Set
			End Property

			''' <summary>
			''' Maps to the UseWebPDPI bit; Convert2WebP copies DPI only when this is on and the
			''' source DPI computes to a positive value.
			''' </summary>
			Public Property UseDPI() As Boolean
				Get
					Return ((_Flags And ParamFlags.UseWebPDPI) <> 0)
				End Get
				Set(value As Boolean)
					Select Case value
						Case True
							_Flags = _Flags Or ParamFlags.UseWebPDPI
						Case False
							_Flags = _Flags And Not ParamFlags.UseWebPDPI
					End Select
				End Set
			End Property

			Public Overrides Property ParamString() As String
				Get
					Return ImageType.ToString & ParamSep & Extension & ParamSep & _Flags & ParamSep & Size.Width & ParamSep & Size.Height &
						   ParamSep & Quality.ToString
				End Get
				Set(value As String)
					Dim Index As Integer = 0
					Try
						Dim p() As String = SplitParamString(value, Index)
						Quality = CInt(p(Index))
					Catch exp As ArgumentNullException

					Catch ex As Exception

					End Try
				End Set
			End Property

			Public Overrides Function Convert(hPic As Picture) As Picture
				Return Convert2WebP(hPic, Me)
			End Function

			''' <summary>
			''' DPI copying and lossless mode are off in the defaults.
			''' </summary>
			Public Shared Function DefaultParam() As ParamWebP
				Dim DefParam As New ParamWebP
				DefParam._Flags = ParamFlags.UseQuality Or ParamFlags.UseExif Or
									  ParamFlags.UseIPTCIIM Or ParamFlags.UseXMP Or ParamFlags.UseExifThumbnail
				With DefParam
					.Extension = FixedTexts.WEBPExtension
					.ImageType = Type.WEBP
				End With
				Return DefParam
			End Function
		End Class

		''' <summary>
		''' JPEG XR options; UseICCWarning works with the HideJPEGXRICCWarning bit to control the
		''' question Convert2JPEGXR asks before embedding a profile.
		''' </summary>
		Public Class ParamJPEGXR : Inherits ParamStandard
			Public Quality As Integer = 97
			Public SubSampling As SubSampling = SubSampling.Sampling_4_2_2

			Public Property UseTransparency() As Boolean
				Get
					Return ((_Flags And ParamFlags.UseTransparency) <> 0)
				End Get
				Set(value As Boolean)
					Select Case value
						Case True
							_Flags = _Flags Or ParamFlags.UseTransparency
						Case False
							_Flags = _Flags And Not ParamFlags.UseTransparency
					End Select
				End Set
			End Property

			Public Property LossLess() As Boolean
				Get
					Return ((_Flags And ParamFlags.IsLossLess) <> 0)
				End Get
				Set(value As Boolean)
					Select Case value
						Case True
							_Flags = (_Flags Or ParamFlags.IsLossLess) And Not ParamFlags.UseQuality
						Case False
							_Flags = _Flags And Not ParamFlags.IsLossLess Or ParamFlags.UseQuality
					End Select
				End Set
			End Property

			Public Property UseExif() As Boolean
				Get
					Return ((_Flags And ParamFlags.UseExif) <> 0)
				End Get
				Set(value As Boolean)
					Select Case value
						Case True
							_Flags = _Flags Or ParamFlags.UseExif
						Case False
							_Flags = _Flags And Not ParamFlags.UseExif
					End Select
				End Set
			End Property

			Public Property UseIPTCIIM() As Boolean
				Get
					Return ((_Flags And ParamFlags.UseIPTCIIM) <> 0)
				End Get
				Set(value As Boolean)
					Select Case value
						Case True
							_Flags = _Flags Or ParamFlags.UseIPTCIIM
						Case False
							_Flags = _Flags And Not ParamFlags.UseIPTCIIM
					End Select
				End Set
			End Property

			Public Property UseXMP() As Boolean
				Get
					Return ((_Flags And ParamFlags.UseXMP) <> 0)
				End Get
				Set(value As Boolean)
					Select Case value
						Case True
							_Flags = _Flags Or ParamFlags.UseXMP
						Case False
							_Flags = _Flags And Not ParamFlags.UseXMP
					End Select
				End Set
			End Property

			Public Property UseThumbnail() As Boolean
				Get
					Return ((_Flags And ParamFlags.UseJPEGXRThumbnail) <> 0)
				End Get
				Set(value As Boolean)
					Select Case value
						Case True
							_Flags = _Flags Or ParamFlags.UseJPEGXRThumbnail
						Case False
							_Flags = _Flags And Not ParamFlags.UseJPEGXRThumbnail
					End Select
				End Set
			End Property

			''' <summary>
			''' True only when an ICC profile is to be copied and the warning has not been hidden;
			''' the setter flips only the hide bit, so setting True while CopyICCProfile is False
			''' still reads back False.
			''' </summary>
			Public Property UseICCWarning() As Boolean
				Get
					If ((_Flags And ParamFlags.HideJPEGXRICCWarning) <> 0) Then Return False
					Return ((_Flags And ParamFlags.OriginalICC) <> 0)
				End Get
				Set(value As Boolean)
					Select Case value
						Case True
							_Flags = _Flags And Not ParamFlags.HideJPEGXRICCWarning
						Case False
							_Flags = _Flags Or ParamFlags.HideJPEGXRICCWarning
					End Select
				End Set
			End Property

			Public Overrides Property ParamString() As String
				Get
					Return ImageType.ToString & ParamSep & Extension & ParamSep & _Flags & ParamSep & Size.Width & ParamSep & Size.Height &
						   ParamSep & Quality.ToString & ParamSep & CInt(SubSampling)
				End Get
				Set(value As String)
					Dim Index As Integer = 0
					Try
						Dim p() As String = SplitParamString(value, Index)
						Quality = CInt(p(Index))
						SubSampling = CType(CByte(p(Index + 1)), SubSampling)
					Catch exp As ArgumentNullException

					Catch ex As Exception

					End Try
				End Set
			End Property

			Public Overrides Function Convert(hPic As Picture) As Picture
				Return Convert2JPEGXR(hPic, Me)
			End Function

			''' <summary>
			''' The defaults enable the JPEG XR thumbnail rather than an Exif one; lossless and
			''' transparency are off.
			''' </summary>
			Public Shared Function DefaultParam() As ParamJPEGXR
				Dim DefParam As New ParamJPEGXR
				DefParam._Flags = ParamFlags.UseQuality Or ParamFlags.UseExif Or
									  ParamFlags.UseIPTCIIM Or ParamFlags.UseXMP Or ParamFlags.UseJPEGXRThumbnail
				With DefParam
					.Extension = FixedTexts.JpgXRExtension
					.ImageType = Type.JPEGXR
				End With
				Return DefParam
			End Function
		End Class

		''' <summary>
		''' BMP options; quality and subsampling go to the BMP encoder, and Compression lets
		''' Convert2BMP pick a compressed mode.
		''' </summary>
		Public Class ParamBMP : Inherits ParamStandard

			Public Quality As Integer = 97
			Public SubSampling As SubSampling = SubSampling.Sampling_4_4_4

			Public Overrides Function Convert(hPic As Picture) As Picture
				Return Convert2BMP(hPic, Me)
			End Function

			Public Shared Function DefaultParam() As ParamBMP
				Dim DefParam As New ParamBMP
				DefParam._Flags = ParamFlags.UseTransparencyWarning

				With DefParam
					.Extension = FixedTexts.BMPExtension
					.ImageType = Type.BMP
					' Clears UseCompression and UseQuality, leaving UseTransparencyWarning as the
					' only bit set.
					.Compression = False
				End With
				Return DefParam
			End Function

			Public Overrides Property ParamString() As String
				Get
					' Compression is written as True or False text and read back with CBool
					' through the setter, which also resets UseQuality to match.
					Return ImageType.ToString & ParamSep & Extension & ParamSep & _Flags & ParamSep & Size.Width & ParamSep & Size.Height &
							ParamSep & Quality.ToString & ParamSep & CInt(SubSampling) & ParamSep & Compression.ToString
				End Get
				Set(value As String)
					Dim Index As Integer = 0
					Try
						Dim p() As String = SplitParamString(value, Index)
						Quality = CInt(p(Index))
						SubSampling = CType(CByte(p(Index + 1)), SubSampling)
						Compression = CBool(p(Index + 2))
					Catch exp As ArgumentNullException

					Catch ex As Exception

					End Try
				End Set
			End Property

			Public Property Compression() As Boolean
				Get
					Return (_Flags And ParamFlags.UseCompression) <> 0
				End Get
				Set(value As Boolean)
					Select Case value
						Case True
							' The compression and quality bits are always set and cleared together
							' here.
							_Flags = _Flags Or ParamFlags.UseCompression Or ParamFlags.UseQuality
						Case False
							_Flags = _Flags And Not ParamFlags.UseCompression And Not ParamFlags.UseQuality
					End Select
				End Set
			End Property

			Public Property UseTransparencyWarning() As Boolean
				Get
					Return ((_Flags And ParamFlags.UseTransparencyWarning) <> 0)
				End Get
				Set(value As Boolean)
					Select Case value
						Case True
							_Flags = _Flags Or ParamFlags.UseTransparencyWarning
						Case False
							_Flags = _Flags And Not ParamFlags.UseTransparencyWarning
					End Select
				End Set
			End Property

			Public Property UseTransparency() As Boolean
				Get
					Return ((_Flags And ParamFlags.UseTransparency) <> 0)
				End Get
				Set(value As Boolean)
					Select Case value
						Case True
							_Flags = _Flags Or ParamFlags.UseTransparency
						Case False
							_Flags = _Flags And Not ParamFlags.UseTransparency
					End Select
				End Set
			End Property

		End Class

		''' <summary>
		''' PPM has no options beyond the base; the flags stay None, so conversion is at the
		''' picture's own size.
		''' </summary>
		Public Class ParamPPM : Inherits ParamStandard

			Public Sub New()
			End Sub

			Public Overrides Function Convert(hPic As Picture) As Picture
				Return Convert2PPM(hPic, Me)
			End Function

			Public Shared Function DefaultParam() As ParamPPM
				Dim DefParam As New ParamPPM
				With DefParam
					.Extension = FixedTexts.PPMExtension
					.ImageType = Type.PPM
				End With
				Return DefParam
			End Function
		End Class

		''' <summary>
		''' PCX options, which FromString cannot produce; compression is stored as the
		''' UseCompression bit and reads back as RLE or None.
		''' </summary>
		Public Class ParamPCX : Inherits ParamStandard

			Public Sub New()
			End Sub

			''' <summary>
			''' Writes are ignored; reads still report the OriginalICC bit, which this class never
			''' sets itself.
			''' </summary>
			Public Overrides Property CopyICCProfile() As Boolean
				Get
					Return MyBase.CopyICCProfile
				End Get
				Set(value As Boolean)
				End Set
			End Property

			Public Property Compression() As PCX.PCXHeader.PCXCompression
				Get
					If ((_Flags And ParamFlags.UseCompression) <> 0) Then Return PCX.PCXHeader.PCXCompression.RLE
					Return PCX.PCXHeader.PCXCompression.None
				End Get
				Set(value As PCX.PCXHeader.PCXCompression)
					' Any mode other than RLE clears the bit, so it reads back as None.
					Select Case value
						Case PCX.PCXHeader.PCXCompression.RLE
							_Flags = _Flags Or ParamFlags.UseCompression
						Case Else
							_Flags = _Flags And Not ParamFlags.UseCompression
					End Select
				End Set
			End Property

			Public Property UseTransparencyWarning() As Boolean
				Get
					Return ((_Flags And ParamFlags.UseTransparencyWarning) <> 0)
				End Get
				Set(value As Boolean)
					Select Case value
						Case True
							_Flags = _Flags Or ParamFlags.UseTransparencyWarning
						Case False
							_Flags = _Flags And Not ParamFlags.UseTransparencyWarning
					End Select
				End Set
			End Property

			Public Property UseNoCompressionWarning() As Boolean
				Get
					Return ((_Flags And ParamFlags.UseNoCompressionWarning) <> 0)
				End Get
				Set(value As Boolean)
					Select Case value
						Case True
							_Flags = _Flags Or ParamFlags.UseNoCompressionWarning
						Case False
							_Flags = _Flags And Not ParamFlags.UseNoCompressionWarning
					End Select
				End Set
			End Property

			Public Overrides Function Convert(hPic As Picture) As Picture
				Return Convert2PCX(hPic, Me)
			End Function

			Public Property UseTransparency() As Boolean
				Get
					Return ((_Flags And ParamFlags.UseTransparency) <> 0)
				End Get
				Set(value As Boolean)
					Select Case value
						Case True
							_Flags = _Flags Or ParamFlags.UseTransparency
						Case False
							_Flags = _Flags And Not ParamFlags.UseTransparency
					End Select
				End Set
			End Property

		End Class

#End Region

#Region "Convert methods"

		''' <summary>
		''' Bitmaps gathered for one conversion; RightImage is filled only for 3D sources and stays
		''' Nothing otherwise.
		''' </summary>
		Private Class ImagePair
			Public LeftImage As Bitmap
			Public RightImage As Bitmap
		End Class

		''' <summary>
		''' Fetches the unscaled bitmaps: both eyes of a 3D picture, or the first bitmap otherwise.
		''' hPic.UseICCProfile is set to the opposite of CopyICCProfile for the fetch and then
		''' restored. Any exception is shown in a message box with the source type and parameter
		''' string and yields False, which every caller turns into a Nothing result.
		''' </summary>
		Private Function SplitImage(ByVal hPic As Picture, ByVal Images As ImagePair, ByVal Param As ParamStandard) As Boolean
			Try
				Dim OldUseICC As Boolean = hPic.UseICCProfile
				hPic.UseICCProfile = Not Param.CopyICCProfile
				If hPic.Is3D Then
					hPic.Get3DSingleImages(Images.LeftImage, Images.RightImage, -1, -1, Type.[Nothing], -1)
				Else
					' A 2D picture contributes only its first bitmap.
					Images.LeftImage = hPic.Bitmap(0)
				End If
				hPic.UseICCProfile = OldUseICC
				Return True
			Catch ex As Exception
				Message.Show(ex.Message, FixedTexts.Convert & hPic.ImageType.ToString & FixedTexts.WithError & Param.ParamString,
										 eIcon.Error, eButton.Ok, eButton.None, String.Empty)
				Return False
			End Try
		End Function

		''' <summary>
		''' Performs the same fetch as SplitImage, then scales each bitmap to the target size with
		''' high-quality bicubic interpolation, passing HQinterpolation through to HQScale; callers
		''' pass False or their UseTransparency flag. Errors are reported and return False in the
		''' same way.
		''' </summary>
		Private Function ScaleBitmap(ByVal hPic As Picture, ByVal Images As ImagePair, ByVal Param As ParamStandard, Optional HQinterpolation As Boolean = True) As Boolean
			Try
				Dim OldUseICC As Boolean = hPic.UseICCProfile
				Dim NewSize As Size
				hPic.UseICCProfile = Not Param.CopyICCProfile
				If hPic.Is3D Then
					hPic.Get3DSingleImages(Images.LeftImage, Images.RightImage, -1, -1, Type.[Nothing], -1)
				Else
					Images.LeftImage = hPic.Bitmap(0)
				End If
				hPic.UseICCProfile = OldUseICC
				Select Case hPic.Orientation
					' For a picture tagged as turned by 90 or 270 degrees, the requested width and
					' height are exchanged, so Param.Size 800×600 becomes 600×800; Normal, 180 and
					' other orientations use Param.Size as given.
					Case TiffOrientation.Rotate270, TiffOrientation.Rotate90
						NewSize = New Size(Param.Size.Height, Param.Size.Width)
					Case Else
						NewSize = Param.Size
				End Select
				Images.LeftImage = Picture.HQScale(Images.LeftImage, NewSize, HQinterpolation, System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic)
				' The right image is scaled to the same size, so both eyes of a stereo pair stay
				' matched.
				If Images.RightImage IsNot Nothing Then Images.RightImage = Picture.HQScale(Images.RightImage, NewSize, HQinterpolation, System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic)
				Return True
			Catch ex As Exception
				Message.Show(ex.Message, FixedTexts.Convert & hPic.ImageType.ToString & FixedTexts.WithError & Param.ParamString,
										 eIcon.Error, eButton.Ok, eButton.None, String.Empty)
				Return False
			End Try
		End Function

		''' <summary>
		''' Writes a JPEG, or an MPO, JPS or SSI stereo file when the source is 3D and the extension
		''' asks for it, then copies metadata section by section according to Param. Returns Nothing
		''' for a missing source, a failed bitmap fetch or an empty left image.
		''' </summary>
		Public Function Convert2JPEG(hPic As Picture, Param As ParamJPEG) As Picture
			If (hPic Is Nothing) Then Return Nothing
			' Width and height are read before any scaling, because the Exif section needs the
			' original size for ScaleExifInfo.
			Dim OrgWidth As Integer = hPic.Width
			Dim OrgHeight As Integer = hPic.Height 'Needed for exif rotation
			Dim Images As New ImagePair
			Dim Sizeable As Boolean = ((Param.Flags And ParamFlags.Sizeable) <> 0)

			If Not Sizeable Then
				If Not SplitImage(hPic, Images, Param) Then Return Nothing
			Else
				If Not ScaleBitmap(hPic, Images, Param, False) Then Return Nothing
			End If
			If Images.LeftImage Is Nothing Then Return Nothing

			Dim ICCData As Binary
			Dim JpegImg As JPEG
			Dim NewPic As Picture
			Dim Sampling As SubSampling
			Dim ThumbImage As Image

			' The internal codec handles only 4:4:4 and 4:2:0; anything else, including the 4:2:2
			' default, becomes 4:4:4, so the default parameters encode as 4:4:4 with that codec.
			' Other codecs take the requested value.
			Select Case JPEG.JPEGCodec
				Case JPEG.eJPEGCodec.Internal
					Select Case Param.SubSampling
						Case SubSampling.Sampling_4_4_4
							Sampling = SubSampling.Sampling_4_4_4
						Case SubSampling.Sampling_4_2_0
							Sampling = SubSampling.Sampling_4_2_0
						Case Else
							Sampling = SubSampling.Sampling_4_4_4
					End Select
				Case Else
					Sampling = Param.SubSampling
			End Select

			' Param.Extension(Is3D) returns the plain JPEG extension for 2D sources, so the stereo
			' cases are reached only by 3D ones; the stereo encoders get Quality but not Sampling.
			Select Case Param.Extension(hPic.Is3D)

				Case FixedTexts.MPOExtension
					NewPic = Picture.Create3DPicture(Images.LeftImage, Images.RightImage, Type.MPO, Param.Quality, Nothing, Nothing, Nothing, Picture.StereoViewType.Unknown, 0)
					' The JPEG object inside the new 3D picture is taken out, so the metadata
					' steps below work on it the same way as on a single JPEG.
					JpegImg = CType(NewPic.SourceClass, JPEG)

				Case FixedTexts.JPSExtension
					NewPic = Picture.Create3DPicture(Images.LeftImage, Images.RightImage, Type.JPS, Param.Quality, Nothing, Nothing, Nothing, Picture.StereoViewType.Unknown, 0)
					JpegImg = CType(NewPic.SourceClass, JPEG)

				Case FixedTexts.SSIExtension
					NewPic = Picture.Create3DPicture(Images.LeftImage, Images.RightImage, Type.SSI, Param.Quality, Nothing, Nothing, Nothing, Picture.StereoViewType.Unknown, 0)
					JpegImg = CType(NewPic.SourceClass, JPEG)

				Case Else
					JpegImg = New JPEG(Images.LeftImage, Param.Quality, Sampling, False)
					NewPic = New Picture(JpegImg, Type.JPEG)

			End Select

			#Region "Exif Section"

			' After the source Exif is imported, ScaleExifInfo receives the original size, with
			' width and height exchanged for 90 and 270 degree tags, together with the new bitmap
			' size; a 4000×3000 source tagged Rotate90, for example, passes 3000×4000. The tag is
			' then reset to Normal.
			If Param.UseExif Then
				JpegImg.ExifImport(hPic.ExifObject)
				Select Case JpegImg.Orientation
					Case TiffOrientation.Rotate270
						Picture.ScaleExifInfo(JpegImg.ExifObject, New Size(OrgHeight, OrgWidth), Images.LeftImage.Size)
					Case TiffOrientation.Rotate90
						Picture.ScaleExifInfo(JpegImg.ExifObject, New Size(OrgHeight, OrgWidth), Images.LeftImage.Size)
					Case TiffOrientation.Rotate180
						Picture.ScaleExifInfo(JpegImg.ExifObject, New Size(OrgWidth, OrgHeight), Images.LeftImage.Size)
				End Select
				JpegImg.Orientation = TiffOrientation.Normal 'No exif rotation required
			Else
				' With Exif off, any Exif block on the new image is removed.
				JpegImg.ExifDelete()
			End If

			#End Region

			#Region "IPTC Section"

			If Param.UseIPTCIIM Then
				JpegImg.IPTCData = hPic.IPTCObject
			Else
				' Cleared explicitly rather than left as the encoder made it.
				JpegImg.IPTCData = Nothing
			End If

			#End Region

			#Region "XMP Section"

			' For a rotated source, RotateXMPInfo adjusts the XMP orientation data and, if it
			' reports a change, a new packet is built from the document; otherwise the source's
			' XMP bytes are copied. A rotated source without an XMP document leaves XMPData as the
			' encoder set it.
			If Param.UseXMP Then
				Dim Orient As TiffOrientation = hPic.Orientation
				If Orient <> TiffOrientation.Normal AndAlso Orient <> TiffOrientation.Unknown Then
					Dim XmpDoc As XMP.Document = hPic.XMPDocument
					If XmpDoc IsNot Nothing Then
						Dim XmlDoc As XmlDocument = XmpDoc.DataBase

						Dim Rotated As Boolean = False
						Select Case hPic.Orientation
							Case TiffOrientation.Rotate270
								Rotated = Picture.RotateXMPInfo(XmlDoc, TiffOrientation.Rotate270)
							Case TiffOrientation.Rotate90
								Rotated = Picture.RotateXMPInfo(XmlDoc, TiffOrientation.Rotate90)
							Case TiffOrientation.Rotate180
								Rotated = Picture.RotateXMPInfo(XmlDoc, TiffOrientation.Rotate180)
							Case Else

						End Select
						If Rotated Then
							JpegImg.XMPData = New Binary(XmpDoc.BuildXMP(XMP.Optimize.Default,
								FixedTexts.XMPDefaultPacketSpace), Nothing, String.Empty, BinaryCharSet.Default, -1)
						Else
							JpegImg.XMPData = hPic.XMPDataEx
						End If
					End If
				Else
					JpegImg.XMPData = hPic.XMPDataEx
				End If
			Else
				JpegImg.XMPData = Nothing
			End If

			#End Region

			#Region "ICC Section"

			' ICCData is kept beyond this section, so the 3D thumbnail below can be colour-managed
			' with the same profile.
			ICCData = Nothing
			If hPic.HasICC Then
				If Param.CopyICCProfile Then
					ICCData = hPic.ICCObject
					NewPic.ICCObject = ICCData
				End If
			End If

			#End Region

			#Region "Thumbnail Section"

			' For a 3D result the thumbnail comes from the left eye: a clone shrunk by
			' MakeExifThumb when full Exif compatibility is on, or otherwise a fast resize to
			' 160×160; with a copied profile it is then run through the colour management module
			' with soft proofing. A 2D result lets the JPEG create its own Exif thumbnail.
			If Param.UseExifThumbnail Then
				If NewPic.Is3D Then
					If JPEG.FullExifCompatible Then
						ThumbImage = CType(Images.LeftImage.Clone, Image)
						JPEG.MakeExifThumb(ThumbImage)
					Else
						ThumbImage = Picture.FastResize(Images.LeftImage, New Size(160, 160))
					End If
					If ICCData IsNot Nothing Then
						ColorProfile.CMS.ApplyICCProfile(CType(ThumbImage, Bitmap), ICCData, ColorProfile.CMS.CMSEnum.LCMSdwFlags.SOFTPROOFING Or ColorProfile.CMS.CMSEnum.LCMSdwFlags.HIGHRESPRECALC)
					End If

					' Only when the result has no Exif yet is a new block made: a second page is
					' added, and the thumbnail is stored on it as a quality 75, 4:2:2 JPEG.
					If Not JpegImg.HasExif Then
						'Create Exif with a thumbnail page
						JpegImg.ExifCreate()
						Dim ExifTiff As Tiff = JpegImg.ExifObject
						ExifTiff.Page(0).PageAdd(String.Empty)
						With ExifTiff.Page(1)
							.ThumbNail = New JPEG(CType(ThumbImage, Bitmap), 75, SubSampling.Sampling_4_2_2, True).Data
						End With
					End If
				Else
					JpegImg.ThumbnailCreate(ThumbType.Exif, JPEG.ThumbCreate.Allways)
				End If
			Else
				' With thumbnails off, an Exif block of exactly two pages, the shape the 3D branch
				' builds, is trimmed through PageDelete on its first page.
				If JpegImg.HasExif Then
					With JpegImg.ExifObject
						If .Pages = 2 Then .Page(0).PageDelete()
					End With
				End If
			End If

			#End Region

			' These optional thumbnails do not depend on the Exif thumbnail or on each other; the
			' VGA and HD MPO previews can both be made.
			If Param.UseJPEGThumbnail Then
				JpegImg.ThumbnailCreate(ThumbType.JPEG, JPEG.ThumbCreate.Allways)
			End If

			If Param.UseMPOThumbnailVGA Then
				JpegImg.MPOCreateThumbnail(False)
			End If
			If Param.UseMPOThumbnailHD Then
				JpegImg.MPOCreateThumbnail(True)
			End If

			' DPI is always copied from the source, whatever the flags say.
			NewPic.DPI = hPic.DPI

			Return NewPic

		End Function

		''' <summary>
		''' Encodes the left bitmap as TIFF with the chosen compression, then adds Exif, IPTC, XMP,
		''' ICC and thumbnails; the right image of a 3D source is not used.
		''' </summary>
		Public Function Convert2TIFF(hPic As Picture, Param As ParamTIFF) As Picture
			If (hPic Is Nothing) Then Return Nothing

			Dim OrgWidth As Integer = hPic.Width
			Dim OrgHeight As Integer = hPic.Height 'Needed for exif rotation
			Dim Images As New ImagePair
			Dim Sizeable As Boolean = ((Param.Flags And ParamFlags.Sizeable) <> 0)

			If Not Sizeable Then
				If Not SplitImage(hPic, Images, Param) Then Return Nothing
			Else
				If Not ScaleBitmap(hPic, Images, Param, Param.UseTransparency) Then Return Nothing
			End If
			If Images.LeftImage Is Nothing Then Return Nothing

			Dim TiffData As Binary = Nothing
			Dim DoJpeg As Boolean = False

			#Region "TIFF Codec Section"

			' Uncompressed, LZW and RLE go through the GDI+ TIFF encoder with one compression
			' parameter, and the stream is rewound before its bytes are wrapped; the two JPEG
			' modes encode a JPEG stream instead and set DoJpeg. A Compression value outside these
			' five leaves TiffData Nothing.
			Using ms As New IO.MemoryStream
				Using ParameterList As New System.Drawing.Imaging.EncoderParameters(1)
					Select Case Param.Compression
						Case Tiff.Compression.UnCompressed
							ParameterList.Param(0) = New System.Drawing.Imaging.EncoderParameter(System.Drawing.Imaging.Encoder.Compression, CLng(System.Drawing.Imaging.EncoderValue.CompressionNone))
							Images.LeftImage.Save(ms, Tiff.GetEncoderInfo, ParameterList)
							ms.Position = 0
							TiffData = Binary.CreateInstance(ms, Nothing, FixedTexts.ProgData, BinaryCharSet.Default, -1)
						Case Tiff.Compression.LZW
							ParameterList.Param(0) = New System.Drawing.Imaging.EncoderParameter(System.Drawing.Imaging.Encoder.Compression, CLng(System.Drawing.Imaging.EncoderValue.CompressionLZW))
							Images.LeftImage.Save(ms, Tiff.GetEncoderInfo, ParameterList)
							ms.Position = 0
							TiffData = Binary.CreateInstance(ms, Nothing, FixedTexts.ProgData, BinaryCharSet.Default, -1)
						Case Tiff.Compression.JPEG_444
							Dim JPEG_444 As New JPEG(Images.LeftImage, Param.Quality, SubSampling.Sampling_4_4_4, False)
							TiffData = JPEG_444.Data
							DoJpeg = True
						Case Tiff.Compression.JPEG_420
							Dim JPEG_420 As New JPEG(Images.LeftImage, Param.Quality, SubSampling.Sampling_4_2_0, False)
							TiffData = JPEG_420.Data
							DoJpeg = True
						Case Tiff.Compression.RLE
							ParameterList.Param(0) = New System.Drawing.Imaging.EncoderParameter(System.Drawing.Imaging.Encoder.Compression, CLng(System.Drawing.Imaging.EncoderValue.CompressionRle))
							Images.LeftImage.Save(ms, Tiff.GetEncoderInfo, ParameterList)
							ms.Position = 0
							TiffData = Binary.CreateInstance(ms, Nothing, FixedTexts.ProgData, BinaryCharSet.Default, -1)
					End Select
				End Using
				ms.Close()
			End Using
			#End Region

			Dim hTif As Tiff

			' JPEG bytes are placed in a new Tiff through the first page's ThumbNail, with
			' NewSubfileType 0 marking the main image; GDI+ output is parsed directly as TIFF,
			' &H2A being the TIFF magic number 42.
			If DoJpeg Then
				hTif = New Tiff
				With hTif.Page(0)
					.ThumbNail = TiffData
					.TagAdd(ExifTag.NewSubfileType, 0, TIFF_IFDType.Unknown)
				End With
			Else
				hTif = New Tiff(TiffData, &H2A, FixedTexts.ProgData, True, Nothing, Nothing, Nothing)
			End If
			' The encoded bytes are disposed once hTif has been built from them, if the Binary
			' instance is disposable.
			If TypeOf CObj(TiffData) Is IDisposable Then
				DirectCast(CObj(TiffData), IDisposable).Dispose()
			End If

			#Region "Exif Section"

			If Param.UseExif Then
				' Applies the same size correction and orientation reset as Convert2JPEG, but to
				' hTif itself, followed by PageDelete on the first page.
				hTif.ExifImport(hPic.ExifObject, 42, FixedTexts.ProgData, True)
				Select Case hTif.Orientation
					Case TiffOrientation.Rotate90
						Picture.ScaleExifInfo(hTif, New Size(OrgHeight, OrgWidth), Images.LeftImage.Size)
					Case TiffOrientation.Rotate270
						Picture.ScaleExifInfo(hTif, New Size(OrgHeight, OrgWidth), Images.LeftImage.Size)
					Case TiffOrientation.Rotate180
						Picture.ScaleExifInfo(hTif, New Size(OrgWidth, OrgHeight), Images.LeftImage.Size)
				End Select
				hTif.Orientation = TiffOrientation.Normal 'No exif rotation required
				hTif.Page(0).PageDelete()
			End If

			#End Region

			#Region "IPTC Section"

			' Only set when wanted; with the flag off, hTif keeps whatever IPTC it already has.
			If Param.UseIPTCIIM Then
				hTif.IPTCData = hPic.IPTCObject
			End If

			#End Region

			#Region "XMP Section"

			If Param.UseXMP Then
				Dim Orient As TiffOrientation = hPic.Orientation
				If Not ((Orient = TiffOrientation.Normal) OrElse (Orient = TiffOrientation.Unknown)) Then
					Dim XmpDoc As XMP.Document = hPic.XMPDocument
					If XmpDoc IsNot Nothing Then
						Dim XmlDoc As XmlDocument = XmpDoc.DataBase
						Dim Rotated As Boolean = False

						Select Case hPic.Orientation
							Case TiffOrientation.Rotate90
								Rotated = Picture.RotateXMPInfo(XmlDoc, TiffOrientation.Rotate90)
							Case TiffOrientation.Rotate270
								Rotated = Picture.RotateXMPInfo(XmlDoc, TiffOrientation.Rotate270)
							Case TiffOrientation.Rotate180
								Rotated = Picture.RotateXMPInfo(XmlDoc, TiffOrientation.Rotate180)
							Case Else
						End Select

						If Rotated Then
							hTif.XMPData = New Binary(XmpDoc.BuildXMP(XMP.Optimize.Default,
							   FixedTexts.XMPDefaultPacketSpace), Nothing, String.Empty, BinaryCharSet.Default, -1)
						Else
							hTif.XMPData = hPic.XMPDataEx
						End If
					End If
				Else
					hTif.XMPData = hPic.XMPDataEx
				End If
			Else
				hTif.XMPData = Nothing
			End If

			#End Region

			#Region "ICC Section"

			If hPic.HasICC Then
				If Param.CopyICCProfile Then
					hTif.ICCData = hPic.ICCObject
				End If
			End If

			#End Region

			#Region "Thumbnail Section"

			' The Exif thumbnail and an RGB TIFF thumbnail can both be created.
			If Param.UseExifThumbnail Then
				hTif.ThumbnailCreate(ThumbType.Exif, JPEG.ThumbCreate.Allways)
			End If

			If Param.UseTiffThumbnail Then
				hTif.ThumbnailCreate(ThumbType.RGB, JPEG.ThumbCreate.Allways)
			End If

			#End Region

			' The Picture is built only after all metadata has been placed on hTif.
			Dim NewPic As New Picture(hTif, Type.TIFF)
			NewPic.DPI = hPic.DPI
			Return NewPic

		End Function

		''' <summary>
		''' Writes a BMP from the left bitmap. Param must be a ParamBMP, or the DirectCast throws
		''' InvalidCastException. Only DPI is carried over; no Exif, IPTC, XMP or ICC data are
		''' copied.
		''' </summary>
		Public Function Convert2BMP(hPic As Picture, Param As ParamStandard) As Picture
			If (hPic Is Nothing) Then Return Nothing

			Dim Images As New ImagePair
			Dim CompMode As BMP.BitmapCompressionMode
			Dim BmpParam As ParamBMP = DirectCast(Param, ParamBMP)
			Dim Sizeable As Boolean = ((Param.Flags And ParamFlags.Sizeable) <> 0)

			If Not Sizeable Then
				If Not SplitImage(hPic, Images, Param) Then Return Nothing
			Else
				If Not ScaleBitmap(hPic, Images, Param, (BmpParam.Flags And ParamFlags.UseTransparency) <> 0) Then Return Nothing
			End If

			#Region "Encoder"

			' The mode is RGB unless Compression is on; then it follows the pixel format: 24 and
			' 32 bpp RGB use JPEG, 32 bpp ARGB and PARGB use PNG, 4 and 8 bpp indexed use RLE4 and
			' RLE8, and any other format stays RGB. A 32 bpp ARGB bitmap with Compression on, for
			' example, is stored PNG-compressed.
			CompMode = BMP.BitmapCompressionMode.RGB
			If BmpParam.Compression Then
				Dim PixFormat As System.Drawing.Imaging.PixelFormat = Images.LeftImage.PixelFormat
				Select Case PixFormat
					Case System.Drawing.Imaging.PixelFormat.Format24bppRgb, System.Drawing.Imaging.PixelFormat.Format32bppRgb
						CompMode = BMP.BitmapCompressionMode.JPEG
					Case System.Drawing.Imaging.PixelFormat.Format32bppArgb, System.Drawing.Imaging.PixelFormat.Format32bppPArgb
						CompMode = BMP.BitmapCompressionMode.PNG
					Case System.Drawing.Imaging.PixelFormat.Format4bppIndexed
						CompMode = BMP.BitmapCompressionMode.RLE4
					Case System.Drawing.Imaging.PixelFormat.Format8bppIndexed
						CompMode = BMP.BitmapCompressionMode.RLE8
				End Select
			End If

			Dim ImOut As New BMP(Images.LeftImage, CompMode, BmpParam.Quality, BmpParam.SubSampling)
			ImOut.DPI = hPic.DPI

			#End Region

			Return New Picture(ImOut, Type.BMP)

		End Function

		''' <summary>
		''' Writes a PNG, or a PNS stereo file for a 3D source when ImageType is PNS. Exif and IPTC
		''' are either imported as such or turned into XMP properties, and the XMP document gathered
		''' along the way is rotated and attached at the end.
		''' </summary>
		Public Function Convert2PNG(hPic As Picture, Param As ParamPNG) As Picture
			If (hPic Is Nothing) Then Return Nothing

			Dim Images As New ImagePair
			Dim OrgWidth As Integer = hPic.Width
			Dim OrgHeight As Integer = hPic.Height 'Needed for exif rotation
			' Saved before the Exif steps; the XMP rotation step near the end tests this value.
			Dim OrgOrientation As TiffOrientation = hPic.Orientation
			Dim Sizeable As Boolean = ((Param.Flags And ParamFlags.Sizeable) <> 0)

			If Not Sizeable Then
				If Not SplitImage(hPic, Images, Param) Then Return Nothing
			Else
				If Not ScaleBitmap(hPic, Images, Param, Param.UseTransparency) Then Return Nothing
			End If

			Dim NewPic As Picture
			' PNS needs both a 3D source and ImageType PNS; a 3D source with ImageType PNG keeps
			' only its left eye.
			If hPic.Is3D AndAlso Param.ImageType = Type.PNS Then
				NewPic = Picture.Create3DPicture(Images.LeftImage, Images.RightImage, Type.PNS, -1, Nothing, Nothing, Nothing, Picture.StereoViewType.Unknown, 0)
			Else
				Dim hPng As New PNG
				hPng.Picture = Images.LeftImage
				NewPic = New Picture(hPng, Type.PNG)
			End If

			#Region "XMP Section"

			Dim hXMP As XMP.Document = Nothing

			' The XMP base is a clone of the source document or, lacking one, the sidecar file's
			' contents; a source with neither leaves hXMP Nothing until an Exif or IPTC conversion
			' needs a new document.
			If Param.UseXMP Then
				If hPic.HasXMP Then
					hXMP = hPic.XMPDocument.CloneMe
				ElseIf hPic.HasXMPSideCar Then
					Dim SideCarFile As String = hPic.XMPSideCarFileName
					Dim SideCarData As New Binary(Nothing, Nothing, String.Empty, BinaryCharSet.Default, -1)
					' The sidecar file is read whole into a fresh Binary and parsed as an XMP
					' document.
					SideCarData.ReadFile(SideCarFile, -1)
					hXMP = New XMP.Document(SideCarData)
					hXMP.SuspendEvents()
				End If
			End If

			#End Region

			Dim SyncObj As New Object

			#Region "Exif Section"

			If Param.UseExif Then
				If Not Param.UseExifXMP Then

					SyncLock SyncObj

						' PNG.ConvertExifIPTC2XMP is a shared switch; it is forced False for the
						' import and restored in Finally, even if the import throws.
						Dim OldExifConvert As Boolean = PNG.ConvertExifIPTC2XMP
						Try
							PNG.ConvertExifIPTC2XMP = False

							'Import Exif from Picture
							NewPic.ExifImport(hPic.ExifObject)
							'Check for Exif
							Dim ExifTiff As Tiff = NewPic.ExifObject
							' A source without Exif leaves ExifObject Nothing, and then there is
							' nothing to correct.
							If (ExifTiff IsNot Nothing) Then
								'Correct Orientation
								Select Case NewPic.Orientation
									Case TiffOrientation.Rotate270
										Picture.ScaleExifInfo(ExifTiff, New Size(OrgHeight, OrgWidth), Images.LeftImage.Size)
									Case TiffOrientation.Rotate90
										Picture.ScaleExifInfo(ExifTiff, New Size(OrgHeight, OrgWidth), Images.LeftImage.Size)
									Case TiffOrientation.Rotate180
										Picture.ScaleExifInfo(ExifTiff, New Size(OrgWidth, OrgHeight), Images.LeftImage.Size)
									Case Else
								End Select
								ExifTiff.Orientation = TiffOrientation.Normal 'No exif rotation required
							End If
						Finally
							PNG.ConvertExifIPTC2XMP = OldExifConvert
						End Try

					End SyncLock

				Else
					' In this branch Exif goes into XMP instead, so a document is made if neither
					' source XMP nor a sidecar supplied one.
					If hXMP Is Nothing Then
						hXMP = New XMP.Document
						hXMP.SuspendEvents()
					End If
					'Create temporary Exif tags
					Dim TmpTiff As New Tiff
					' The lazy tag import copies the source Exif into a scratch Tiff; the tags
					' deleted next describe the source's strips, tiles, size and sample layout,
					' which do not fit the new PNG pixels.
					TmpTiff.ImportLazyTags(hPic.ExifObject)
					With TmpTiff.Page(0)
						.TagDelete(ExifTag.TileByteCounts)
						.TagDelete(ExifTag.StripByteCounts)
						.TagDelete(ExifTag.StripOffsets)
						.TagDelete(ExifTag.TileOffsets)
						.TagDelete(ExifTag.RowsPerStrip)
						.TagDelete(ExifTag.CellLength)
						.TagDelete(ExifTag.CellWidth)
						.TagDelete(ExifTag.ImageLength)
						.TagDelete(ExifTag.ImageWidth)
						.TagDelete(ExifTag.SampleFormat)
						.TagDelete(ExifTag.SamplesPerPixel)
						.TagDelete(ExifTag.PlanarConfiguration)
					End With

					'Correct Orientation
					Select Case TmpTiff.Orientation
						Case TiffOrientation.Rotate270
							Picture.ScaleExifInfo(TmpTiff, New Size(OrgHeight, OrgWidth), Images.LeftImage.Size)
						Case TiffOrientation.Rotate90
							Picture.ScaleExifInfo(TmpTiff, New Size(OrgHeight, OrgWidth), Images.LeftImage.Size)
						Case TiffOrientation.Rotate180
							Picture.ScaleExifInfo(TmpTiff, New Size(OrgWidth, OrgHeight), Images.LeftImage.Size)
						Case Else
					End Select
					TmpTiff.Orientation = TiffOrientation.Normal 'No exif rotation required

					' ConvertFromTiff writes the trimmed, size-corrected tags into the XML
					' database of hXMP.
					Dim Exf2XMP As New ConvertFromTiff(TmpTiff, hXMP.DataBase)
					Exf2XMP.Import(False, True, True)
				End If
			End If

			#End Region

			#Region "IPTC Section"

			' IPTC follows the same choice: a direct copy with the shared switch held False, or
			' conversion into XMP through ConvertFromIPTC.
			If Param.UseIPTCIIM Then
				If Not Param.UseIPTCXMP Then
					SyncLock SyncObj

						Dim OldIPTCConvert As Boolean = PNG.ConvertExifIPTC2XMP
						Try
							PNG.ConvertExifIPTC2XMP = False
							NewPic.IPTCObject = hPic.IPTCObject
						Finally
							PNG.ConvertExifIPTC2XMP = OldIPTCConvert
						End Try
					End SyncLock

				Else
					If hXMP Is Nothing Then
						hXMP = New XMP.Document
						hXMP.SuspendEvents()
					End If
					' The source IPTC is wrapped in an IPTC reader, and its entries are imported
					' into the database of hXMP with the same Import options as Exif.
					Dim iptc As New ConvertFromIPTC(New IPTC(hPic.IPTCObject, Nothing), hXMP.DataBase)
					iptc.Import(False, True, True)
				End If
			End If

			#End Region

			#Region "XMP Rotation Section"

			' XMP is attached whenever a document exists, so UseExifXMP or UseIPTCXMP alone still
			' produce XMP even with UseXMP off. For a rotated source RotateXMPInfo adjusts the
			' document first, and its result is not used here.
			If hXMP IsNot Nothing Then
				Dim Orient As TiffOrientation = OrgOrientation
				If Not ((Orient = TiffOrientation.Normal) OrElse (Orient = TiffOrientation.Unknown)) Then
					Dim XmD As XmlDocument = hXMP.DataBase

					Select Case hPic.Orientation
						Case TiffOrientation.Rotate90
							Picture.RotateXMPInfo(XmD, TiffOrientation.Rotate90)
						Case TiffOrientation.Rotate270
							Picture.RotateXMPInfo(XmD, TiffOrientation.Rotate270)
						Case TiffOrientation.Rotate180
							Picture.RotateXMPInfo(XmD, TiffOrientation.Rotate180)
						Case Else
					End Select
				End If
				NewPic.XMPDocument = hXMP
			End If

			#End Region

			' DPI is always copied; the ICC profile is copied only when the source has one and
			' CopyICCProfile is set.
			NewPic.DPI = hPic.DPI
			If hPic.HasICC Then
				If Param.CopyICCProfile Then
					NewPic.ICCObject = hPic.ICCObject
				End If
			End If
			Return NewPic

		End Function

		''' <summary>
		''' Encodes the left bitmap with the WebP encoder, lossless or at Param.Quality, then adds
		''' Exif, XMP, IPTC, an optional Exif thumbnail, DPI and ICC.
		''' </summary>
		Public Function Convert2WebP(hPic As Picture, Param As ParamWebP) As Picture
			If (hPic Is Nothing) Then Return Nothing

			Dim OrgWidth As Integer = hPic.Width
			Dim OrgHeight As Integer = hPic.Height 'Needed for exif rotation
			Dim Images As New ImagePair
			Dim WebPData As Binary = Nothing
			Dim Sizeable As Boolean = ((Param.Flags And ParamFlags.Sizeable) <> 0)

			If Not Sizeable Then
				If Not SplitImage(hPic, Images, Param) Then Return Nothing
			Else
				If Not ScaleBitmap(hPic, Images, Param, Param.UseTransparency) Then Return Nothing
			End If
			If Images.LeftImage Is Nothing Then Return Nothing

			Dim ImIn As Bitmap = Images.LeftImage
			#Region "Encoder"
			Dim WebPImg As New WebP(ImIn, Param.Quality, Param.LossLess)

			#End Region

			#Region "Exif Section"

			If Param.UseExif Then
				WebPImg.ExifImport(hPic.ExifObject)
				Select Case WebPImg.Orientation
					Case TiffOrientation.Rotate270
						Picture.ScaleExifInfo(WebPImg.ExifObject, New Size(OrgHeight, OrgWidth), Images.LeftImage.Size)
					Case TiffOrientation.Rotate90
						Picture.ScaleExifInfo(WebPImg.ExifObject, New Size(OrgHeight, OrgWidth), Images.LeftImage.Size)
					Case TiffOrientation.Rotate180
						Picture.ScaleExifInfo(WebPImg.ExifObject, New Size(OrgWidth, OrgHeight), Images.LeftImage.Size)
				End Select
				WebPImg.Orientation = TiffOrientation.Normal 'No exif rotation required
				' When no Exif thumbnail is wanted, PageDelete is called on the first Exif page
				' after the import.
				If Not Param.UseExifThumbnail Then WebPImg.ExifObject.Page(0).PageDelete()
			End If

			#End Region

			#Region "XMP Section"

			' Follows the same XMP rule as Convert2JPEG; with UseXMP off nothing is assigned, so
			' XMPData stays as the encoder left it.
			If Param.UseXMP Then
				Dim Orient As TiffOrientation = hPic.Orientation
				If Not ((Orient = TiffOrientation.Normal) OrElse (Orient = TiffOrientation.Unknown)) Then

					Dim XmpDoc As XMP.Document = hPic.XMPDocument
					If XmpDoc IsNot Nothing Then

						Dim XmlDoc As XmlDocument = XmpDoc.DataBase

						Dim Rotated As Boolean = False
						Select Case hPic.Orientation
							Case TiffOrientation.Rotate270
								Rotated = Picture.RotateXMPInfo(XmlDoc, TiffOrientation.Rotate270)
							Case TiffOrientation.Rotate90
								Rotated = Picture.RotateXMPInfo(XmlDoc, TiffOrientation.Rotate90)
							Case TiffOrientation.Rotate180
								Rotated = Picture.RotateXMPInfo(XmlDoc, TiffOrientation.Rotate180)
							Case Else
						End Select

						If Rotated Then
							WebPImg.XMPData = New Binary(XmpDoc.BuildXMP(XMP.Optimize.Default, FixedTexts.XMPDefaultPacketSpace), Nothing, String.Empty, BinaryCharSet.Default, -1)
						Else
							WebPImg.XMPData = hPic.XMPDataEx
						End If
					End If
				Else
					WebPImg.XMPData = hPic.XMPDataEx
				End If
			End If
			#End Region

			#Region "IPTC Section"

			If Param.UseIPTCIIM Then
				WebPImg.IPTCData = hPic.IPTCObject
			End If

			#End Region

			#Region "Exif Thumbnail Section"

			If Param.UseExifThumbnail Then
				WebPImg.ThumbnailCreate(ThumbType.Exif, JPEG.ThumbCreate.Allways)
			End If

			#End Region

			Dim NewPic As New Picture(WebPImg, Type.WEBP)

			#Region "DPI Section"

			' DPI is copied only on request and only when the source DPI computes to a positive
			' value, so a zero or missing resolution is not copied.
			If Param.UseDPI Then
				Dim PicDPI As DPI = hPic.DPI
				If PicDPI IsNot Nothing Then
					Dim dd As Double = PicDPI.CalcDPI
					If dd > 0 Then NewPic.DPI = hPic.DPI
				End If
			End If

			#End Region

			#Region "ICC Section"

			If hPic.HasICC Then
				If Param.CopyICCProfile Then
					NewPic.ICCObject = hPic.ICCObject
				End If
			End If

			#End Region

			Return NewPic

		End Function

		''' <summary>
		''' Writes a JPEG XR file. If a profile is to be embedded and the warning is enabled, the
		''' user chooses first: Yes continues; All continues and turns the warning off on this
		''' Param, so later calls with it skip the question; No or Cancel return Nothing before any
		''' pixels are read.
		''' </summary>
		Public Function Convert2JPEGXR(hPic As Picture, Param As ParamJPEGXR) As Picture
			If (hPic Is Nothing) Then Return Nothing

			Dim Images As New ImagePair
			Dim JxrData As Binary = Nothing
			'Ask for ICC Profile option if necessary
			If Param.CopyICCProfile AndAlso hPic.HasICC AndAlso
						Param.UseICCWarning Then
				'Ask for ICC Warning
				Select Case Message.Show(String.Format(ResourceHelper.Resource(ResourceHelper.ResourceIndex.MsgJXRICCWarning), FixedTexts.LineBreak),
										 ResourceHelper.Resource(ResourceHelper.ResourceIndex.MsgTitleICCProfile),
										 eIcon.Question, eButton.YesNoAllCancel, eButton.No, String.Empty)

					Case eButton.All
						Param.UseICCWarning = False

					Case eButton.Cancel, eButton.No
						Return Nothing

					Case Else

				End Select
			End If
			' kp1 and n1 hold the source width and height for the Exif size correction and are
			' read before scaling.
			Dim kp1 As Integer = hPic.Width
			Dim n1 As Integer = hPic.Height 'Needed for exif rotation
			Dim Sizeable As Boolean = Param.Sizeable

			If Not Sizeable Then
				If Not SplitImage(hPic, Images, Param) Then Return Nothing
			Else
				If Not ScaleBitmap(hPic, Images, Param, Param.UseTransparency) Then Return Nothing
			End If
			If Images.LeftImage Is Nothing Then Return Nothing

			Dim ImIn As Bitmap = Images.LeftImage
			' The encoder takes quality, subsampling, lossless and transparency directly from
			' Param.
			Dim JxrImg As New JPEGXR(ImIn, Param.Quality, Param.SubSampling, Param.LossLess, Param.UseTransparency)

			' When encoding reports errors, a picture carrying those errors is returned at once,
			' without any metadata.
			If JxrImg.Error.Count > 0 Then
				Return New Picture(JxrImg, Type.JPEGXR, JxrImg.Error)
			End If

			#Region "Exif Section"

			If Param.UseExif Then
				JxrImg.ExifImport(hPic.ExifObject)
				Select Case JxrImg.Orientation
					Case TiffOrientation.Rotate270
						Picture.ScaleExifInfo(JxrImg.ExifObject, New Size(n1, kp1), Images.LeftImage.Size)
					Case TiffOrientation.Rotate90
						Picture.ScaleExifInfo(JxrImg.ExifObject, New Size(n1, kp1), Images.LeftImage.Size)
					Case TiffOrientation.Rotate180
						Picture.ScaleExifInfo(JxrImg.ExifObject, New Size(kp1, n1), Images.LeftImage.Size)
				End Select
				JxrImg.Orientation = TiffOrientation.Normal 'No exif rotation required
			End If

			#End Region

			#Region "IPTC Section"

			If Param.UseIPTCIIM Then
				JxrImg.IPTCData = hPic.IPTCObject
			End If

			#End Region

			#Region "XMP Section"

			If Param.UseXMP Then
				Dim Orient As TiffOrientation = hPic.Orientation
				If Not ((Orient = TiffOrientation.Normal) OrElse (Orient = TiffOrientation.Unknown)) Then
					Dim XmpDoc As XMP.Document = hPic.XMPDocument

					If XmpDoc IsNot Nothing Then
						Dim XmlDoc As XmlDocument = XmpDoc.DataBase
						Dim Rotated As Boolean = False

						Select Case hPic.Orientation
							Case TiffOrientation.Rotate270
								Rotated = Picture.RotateXMPInfo(XmlDoc, TiffOrientation.Rotate270)
							Case TiffOrientation.Rotate90
								Rotated = Picture.RotateXMPInfo(XmlDoc, TiffOrientation.Rotate90)
							Case TiffOrientation.Rotate180
								Rotated = Picture.RotateXMPInfo(XmlDoc, TiffOrientation.Rotate180)
							Case Else
						End Select

						If Rotated Then
							JxrImg.XMPData = New Binary(XmpDoc.BuildXMP(XMP.Optimize.Default, FixedTexts.XMPDefaultPacketSpace), Nothing, String.Empty, BinaryCharSet.Default, -1)
						Else
							JxrImg.XMPData = hPic.XMPDataEx
						End If
					End If
				Else
					JxrImg.XMPData = hPic.XMPDataEx
				End If
			Else
				JxrImg.XMPData = Nothing
			End If

			#End Region

			Dim NewPic As New Picture(JxrImg, Type.JPEGXR)
			NewPic.DPI = hPic.DPI

			#Region "ICC Section"

			' The profile is cleared explicitly when it is not copied.
			If hPic.HasICC AndAlso Param.CopyICCProfile Then
				NewPic.ICCObject = hPic.ICCObject
			Else
				NewPic.ICCObject = Nothing
			End If

			#End Region

			#Region "Thumbnail Section"

			' The thumbnail type is a JPEG XR directory entry, not an Exif thumbnail.
			If Param.UseThumbnail Then
				JxrImg.ThumbnailCreate(ThumbType.JXRDirectoryEntry, JPEG.ThumbCreate.Allways)
			End If

			#End Region

			Return NewPic

		End Function

		''' <summary>
		''' Writes a PPM from the left bitmap alone; no metadata or DPI are carried over, and the
		''' right image of a 3D source is dropped.
		''' </summary>
		Public Function Convert2PPM(hPic As Picture, Param As ParamStandard) As Picture
			If (hPic Is Nothing) Then Return Nothing
			Dim Images As New ImagePair
			Dim Sizeable As Boolean = Param.Sizeable

			If Not Sizeable Then
				If Not SplitImage(hPic, Images, Param) Then Return Nothing
			Else
				If Not ScaleBitmap(hPic, Images, Param, False) Then Return Nothing
			End If
			Dim Result As ImagePair = Images
			Dim ImOut As New PPM(Result.LeftImage)
			Return New Picture(ImOut, Type.PPM)
		End Function

		''' <summary>
		''' Writes a PCX from the left bitmap after up to two questions: one when compression is off
		''' and its warning is on, and one when transparency is on and its warning is on. Each
		''' accepts Yes, All (which turns that warning off on Param), or No and Cancel, which return
		''' Nothing. Only DPI is copied.
		''' </summary>
		Public Function Convert2PCX(hPic As Picture, Param As ParamPCX) As Picture
			If (hPic Is Nothing) Then Return Nothing

			Dim OrgWidth As Integer = hPic.Width
			Dim OrgHeight As Integer = hPic.Height
			Dim Images As New ImagePair
			Dim PcxData As Binary = Nothing
			'Ask for no PCX compression option if necessary
			If Param.Compression = PCX.PCXHeader.PCXCompression.None AndAlso
							Param.UseNoCompressionWarning Then
				'Ask for no PCX compression warning
				Select Case Message.Show(String.Format(ResourceHelper.Resource(ResourceHelper.ResourceIndex.MsgPCXNoCompressionWarning), FixedTexts.LineBreak),
										 ResourceHelper.Resource(ResourceHelper.ResourceIndex.MsgTitleNoCompressionWarning),
										 eIcon.Question, eButton.YesNoAllCancel, eButton.No, String.Empty)

					Case eButton.All
						Param.UseNoCompressionWarning = False

					Case eButton.Cancel, eButton.No
						Return Nothing

					Case Else

				End Select
			End If

			'Ask for PCX transparency neglect option if necessary
			If Param.UseTransparency AndAlso Param.UseTransparencyWarning Then
				'Ask for PCX transparency warning
				Select Case Message.Show(String.Format(ResourceHelper.Resource(ResourceHelper.ResourceIndex.MsgPCXTransparencyWarning), FixedTexts.LineBreak),
										 ResourceHelper.Resource(ResourceHelper.ResourceIndex.MsgTitleTransparencyWarning),
										 eIcon.Question, eButton.YesNoAllCancel, eButton.No, String.Empty)

					Case eButton.All
						Param.UseTransparencyWarning = False

					Case eButton.Cancel, eButton.No
						Return Nothing

					Case Else

				End Select
			End If

			Dim Sizeable As Boolean = Param.Sizeable
			If Not Sizeable Then
				If Not SplitImage(hPic, Images, Param) Then Return Nothing
			Else
				If Not ScaleBitmap(hPic, Images, Param, Param.UseTransparency) Then Return Nothing
			End If
			If Images.LeftImage Is Nothing Then Return Nothing

			Dim ImIn As Bitmap = Images.LeftImage
			' The encoder takes RLE or None from Compression along with the transparency flag; as
			' with JPEG XR, errors come back on the returned Picture.
			Dim PcxImg As New PCX(ImIn, Param.Compression, Param.UseTransparency)
			If PcxImg.Error.Count > 0 Then
				Return New Picture(PcxImg, Type.PCX, PcxImg.Error)
			End If

			Dim NewPic As New Picture(PcxImg, Type.PCX)
			NewPic.DPI = hPic.DPI
			Return NewPic

		End Function

#End Region

	End Module

End Namespace
