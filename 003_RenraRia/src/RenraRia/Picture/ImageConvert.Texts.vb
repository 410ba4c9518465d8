Namespace RenraRia.Picture
    Partial Public Module ImageConvert

        ''' <summary>
        ''' Fixed texts of the converter: cultures, resource class, file extensions and the default messages.
        ''' </summary>
        Friend NotInheritable Class FixedTexts
            Friend Const CultureDe As String = "de"
            Friend Const CultureDefault As String = "en"
            Friend Const ISO2LetterCodeDe As String = "de"
            Friend Const ProgData As String = "ImageConvert"

            Friend Const JPEGExtension As String = ".jpg"
            Friend Const MPOExtension As String = ".mpo"
            Friend Const JPSExtension As String = ".jps"
            Friend Const SSIExtension As String = ".ssi"
            Friend Const TIFFExtension As String = ".tif"
            Friend Const PNGExtension As String = ".png"
            Friend Const WEBPExtension As String = ".webp"
            Friend Const JpgXRExtension As String = ".jxr"
            Friend Const BMPExtension As String = ".bmp"
            Friend Const PPMExtension As String = ".ppm"

            Friend Const JPEGXRICCProfileIsInUse As String = "The picture has an ICC profile.{0}JPEG XR keeps it only as metadata. Copy the profile?"
            Friend Const TitleICCProfile As String = "ICC profile"
            Friend Const PCXTransparencyWarning As String = "PCX has no transparency.{0}Transparent pixels are saved opaque. Go on?"
            Friend Const TitleTransparencyWarning As String = "Transparency"
            Friend Const PCXNoCompressionWarning As String = "This PCX picture is saved without compression.{0}Go on?"
            Friend Const TitleNoCompressionWarning As String = "Compression"

            Friend Const Convert As String = "Convert "
            Friend Const WithError As String = " with error: "
            Friend Shared ReadOnly LineBreak As String = Environment.NewLine
            Friend Const XMPDefaultPacketSpace As String = vbTab
        End Class

        Partial Public MustInherit Class ParamStandard
            ''' <summary>
            ''' Separator of the fields of a parameter string (ParamString).
            ''' </summary>
            Protected Const ParamSep As String = ","

            ''' <summary>
            ''' Reads the fields every format has (type, extension, flags, width, height) from a parameter string and
            ''' returns all its fields; Index is set to the first field of the format's own.
            ''' </summary>
            Protected Function SplitParamString(ByVal value As String, ByRef Index As Integer) As String()
                Dim p() As String = value.Split(ParamSep.Chars(0))
                ImageType = CType([Enum].Parse(GetType(Type), p(0)), Type)
                _Extension = p(1)
                _Flags = CType(CInt(p(2)), ParamFlags)
                Size = New Size(CInt(p(3)), CInt(p(4)))
                Index = 5
                Return p
            End Function
        End Class

    End Module
End Namespace
