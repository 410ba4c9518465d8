' Builds a TIFF/EXIF tag structure from the sections of an XMP document that have been read into
' an INI-style set of sections and keys. Export resets the shared tag counter, creates a fresh
' Tiff and hands each known section, by its name, to one Get… routine. Each routine walks its
' section's keys, matches their lower-cased names, and adds converted tags to page 0, the Exif IFD
' or the GPS IFD, bumping _Count for every tag. The Exif IFD is created on demand by the routines
' that need it, the GPS IFD only when a GPS key is met. Export returns the Tiff only if at least
' one tag was counted.
Imports System.Text
Imports RenraRia.Math

Imports RenraRia.Picture.XMP

Namespace RenraRia.Picture.XMP
    ''' <summary>
    ''' Converter from the XMP sections of a Document to a Tiff; each call to Export builds a new
    ''' result from the same section data.
    ''' </summary>
    Public Class ConvertToExif
        Inherits ConvertTo

        ''' <summary>
        ''' Sections and keys taken from the document's XMPItems at construction; Export reads only
        ''' these.
        ''' </summary>
        Protected _INI As INI.FileBase
        ''' <summary>
        ''' Tiff being filled by the current Export; every Get… routine writes into it, so they may
        ''' only run after Export has created it.
        ''' </summary>
        Protected _Tiff As Tiff

        ''' <summary>
        ''' Number of tags added during the current Export; some keys add two tags, and Export uses
        ''' a value of zero to return Nothing.
        ''' </summary>
        Protected _Count As Integer = 0


        ''' <summary>
        ''' Stores the document's XMP sections; no tags are built until Export is called.
        ''' </summary>
        Public Sub New(Source As Document)
            MyBase.New
            _INI = Source.XMPItems
        End Sub

        ''' <summary>
        ''' Tag count from the most recent Export, or 0 before the first call.
        ''' </summary>
        Public ReadOnly Property Count As Integer
            Get
                Return _Count
            End Get
        End Property

        ''' <summary>
        ''' Runs the whole conversion and returns the Tiff, or Nothing when no key of any handled
        ''' section produced a tag.
        ''' </summary>
        Public Function Export() As Tiff
            ' Reset here so Count and the Nothing result reflect only this run, not an earlier
            ' Export.
            _Count = 0
            _Tiff = New Tiff
            _Tiff.IDName = "Logarithmic"
            ' The loop starts at section index 1, so the section at index 0 is never dispatched.
            For iSec As Integer = 1 To _INI.Count - 1
                Dim tSec As INI.Section = _INI(iSec)
                ' Sections with other names are passed over without effect.
                Select Case tSec.Name
                    Case "Titel"
                        GetTitle(tSec)
                    Case "Kopfdaten"
                        GetKopfdata(tSec)
                    Case "Metadaten"
                        GetExifForward(tSec)
                    ' GPS data and date/time keys share one handler, which writes to the Exif IFD
                    ' and, for GPS keys, to the GPS IFD.
                    Case "GPS-Daten", "Datum & Zeit"
                        GetExif(tSec)
                    Case "Kameradaten"
                        GetExifAux(tSec)
                    Case "Objektivdaten"
                        GetExifExif(tSec)
                End Select
            Next
            ' With nothing converted, callers get Nothing rather than an empty Tiff.
            If _Count > 0 Then
                Return _Tiff
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Writes creation date, creator tool and rating from the title section into page 0 (IFD0).
        ''' </summary>
        Protected Sub GetTitle(Section As INI.Section)
            Dim tKeys() As INI.Key = Section.Keys
            Dim tPage As IFD = _Tiff.Page(0)
            For iKey As Integer = 0 To tKeys.GetUpperBound(0)
                Dim tKey As INI.Key = tKeys(iKey)
                Select Case tKey.Name.ToLower
                    Case "hint02", "xmp:createdate"
                        ' Datum/Zeit wird in Lesezeichenform geschrieben, also: "2019-09-21 22:00:00"
                        ' in EXIF-DateTime aber ist die Form "2019:09:21 22:00:00"
                        ' Lesezeichen: YYYY + - + MM + - + DD + leer + hh + : + mm + : + ss
                        ' EXIF:        YYYY + : + MM + : + DD + leer + hh + : + mm + : + ss
                        _Count += 1
                        ' The XMP date string is parsed in its full XMP form to a date, which
                        ' Picture.ConvertDateToExifDateTime turns into the EXIF date text.
                        tPage.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.DateTime, Picture.ConvertDateToExifDateTime(Types.UTCDateTime.FromString(tKey.Value, Dialog.Routinen.TimeBasics.DateTimeType.XMPFull).DateTime), Nothing, Nothing, Nothing))
                    Case "xmp:creatortool"
                        _Count += 1
                        tPage.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.Software, tKey.Value, Nothing, Nothing, Nothing))
                    ' The rating text is passed on as it stands; conversion to the tag's type is
                    ' left to ImportIFDTag.
                    Case "rating"
                        _Count += 1
                        tPage.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.Rating, tKey.Value, Nothing, Nothing, Nothing))
                End Select
            Next

        End Sub

        ''' <summary>
        ''' Copies header keys (camera make and model, image size, orientation, resolution and
        ''' colour layout) into page 0.
        ''' </summary>
        Protected Sub GetKopfdata(Section As INI.Section)
            Dim tKeys() As INI.Key = Section.Keys
            Dim tPage As IFD = _Tiff.Page(0)
            For iKey As Integer = 0 To tKeys.GetUpperBound(0)
                Dim tKey As INI.Key = tKeys(iKey)
                Select Case tKey.Name.ToLower
                    Case "exif:make"
                        ' Kamera-Hersteller
                        _Count += 1
                        tPage.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.Make, tKey.Value, Nothing, Nothing, Nothing))
                    Case "exif:model"
                        ' Kamera-Typ
                        _Count += 1
                        tPage.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.Model, tKey.Value, Nothing, Nothing, Nothing))
                    ' Width and length are handed over as text; ImportIFDTag receives the raw key
                    ' value.
                    Case "tiff:imagewidth"
                        _Count += 1
                        tPage.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.ImageWidth, tKey.Value, Nothing, Nothing, Nothing))
                    Case "tiff:imagelength"
                        _Count += 1
                        tPage.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.ImageLength, tKey.Value, Nothing, Nothing, Nothing))
                    Case "tiff:orientation"
                        ' Orientierung
                        _Count += 1
                        tPage.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.Orientation, tKey.Value, Nothing, Nothing, Nothing))
                    Case "tiff:resolutionunit"
                        ' Auflösungseinheit
                        _Count += 1
                        tPage.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.ResolutionUnit, tKey.Value, Nothing, Nothing, Nothing))
                    Case "tiff:xresolution"
                        ' Auflösung horizontal
                        _Count += 1
                        tPage.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.XResolution, tKey.Value, Nothing, Nothing, Nothing))
                    Case "tiff:yresolution"
                        ' Auflösung vertikal
                        _Count += 1
                        tPage.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.YResolution, tKey.Value, Nothing, Nothing, Nothing))
                    Case "tiff:ycbcrpositioning"
                        _Count += 1
                        tPage.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.YCbCrPositioning, tKey.Value, Nothing, Nothing, Nothing))
                    Case "tiff:planarconfiguration"
                        _Count += 1
                        tPage.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.PlanarConfiguration, tKey.Value, Nothing, Nothing, Nothing))
                    Case "tiff:samplesperpixel"
                        _Count += 1
                        tPage.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.SamplesPerPixel, tKey.Value, Nothing, Nothing, Nothing))
                    Case "tiff:photometricinterpretation"
                        _Count += 1
                        tPage.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.PhotometricInterpretation, tKey.Value, Nothing, Nothing, Nothing))
                    Case "tiff:compression"
                        _Count += 1
                        tPage.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.Compression, tKey.Value, Nothing, Nothing, Nothing))
                    ' Multi-valued keys come in two forms: the array form is fetched with
                    ' Section.KeyArray under the key's own name and written as a string array.
                    Case "exif:componentsconfiguration"
                        _Count += 1
                        Dim tSAr() As String = Section.KeyArray("exif:componentsconfiguration")
                        tPage.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.ComponentsConfiguration, tSAr, Nothing, Nothing, Nothing))
                    ' The variant whose name ends in an underscore holds all values in one
                    ' space-separated string; for example "1 2 3 0" is split into four strings for
                    ' the tag.
                    Case "exif:componentsconfiguration_"
                        ' weitere Werte als Zahlen-Werte
                        _Count += 1
                        tPage.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.ComponentsConfiguration, tKey.Value.Split(" "c), Nothing, Nothing, Nothing))
                    ' Same array-or-underscore pattern as for the components configuration, here
                    ' for the chromaticity values.
                    Case "tiff:primarychromaticities"
                        _Count += 1
                        Dim tSAr() As String = Section.KeyArray("tiff:primarychromaticities")
                        tPage.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.PrimaryChromaticities, tSAr, Nothing, Nothing, Nothing))
                    Case "tiff:primarychromaticities_"
                        _Count += 1
                        tPage.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.PrimaryChromaticities, tKey.Value.Split(" "c), Nothing, Nothing, Nothing))
                    ' Reference black/white values follow the same two-form pattern.
                    Case "tiff:referenceblackwhite"
                        _Count += 1
                        Dim tSAr() As String = Section.KeyArray("tiff:referenceblackwhite")
                        tPage.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.ReferenceBlackWhite, tSAr, Nothing, Nothing, Nothing))
                        _Count += 1
                    Case "tiff:referenceblackwhite_"
                        tPage.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.ReferenceBlackWhite, tKey.Value.Split(" "c), Nothing, Nothing, Nothing))
                    ' Three namespaces (tiff:, exif:, crs:) each with array and underscore forms
                    ' all feed the single WhitePoint tag.
                    Case "tiff:whitepoint"
                        _Count += 1
                        Dim tSAr() As String = Section.KeyArray("tiff:whitepoint")
                        tPage.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.WhitePoint, tSAr, Nothing, Nothing, Nothing))
                    Case "tiff:whitepoint_"
                        _Count += 1
                        tPage.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.WhitePoint, tKey.Value.Split(" "c), Nothing, Nothing, Nothing))
                    Case "exif:whitepoint"
                        _Count += 1
                        Dim tSAr() As String = Section.KeyArray("exif:whitepoint")
                        tPage.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.WhitePoint, tSAr, Nothing, Nothing, Nothing))
                        _Count += 1
                    Case "exif:whitepoint_"
                        tPage.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.WhitePoint, tKey.Value.Split(" "c), Nothing, Nothing, Nothing))
                        _Count += 1
                    Case "crs:whitepoint"
                        Dim tSAr() As String = Section.KeyArray("crs:whitepoint")
                        _Count += 1
                        tPage.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.WhitePoint, tSAr, Nothing, Nothing, Nothing))
                    Case "crs:whitepoint_"
                        _Count += 1
                        tPage.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.WhitePoint, tKey.Value.Split(" "c), Nothing, Nothing, Nothing))
                End Select
            Next

        End Sub

        Protected Sub GetExifForward(Section As INI.Section)
            Dim tKeys() As INI.Key = Section.Keys
            Dim tPage As IFD = _Tiff.Page(0)
            Dim tSet(1) As String
            For iKey As Integer = 0 To tKeys.GetUpperBound(0)
                Dim tKey As INI.Key = tKeys(iKey)
                Select Case tKey.Name.ToLower
                    Case "dc:title", "xmp:title"
                        tSet(1) = tKey.Value
                    Case "dc:rights", "xmprights:owner"
                        tSet(0) = tKey.Value
                    ' The creator produces two tags, which is why the counter rises by 2.
                    Case "dc:creator", "xmp:author"
                        _Count += 2
                        tPage.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.Artist, tKey.Value, Nothing, Nothing, Nothing))
                        ' XP tags are written as UTF-16 little-endian bytes with an added NUL
                        ' terminator; for example "Ann" becomes six bytes plus two zero bytes.
                        tPage.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.XPAuthor, System.Text.Encoding.Unicode.GetBytes(tKey.Value & vbNullChar), Nothing, Nothing, Nothing))
                    ' Description likewise goes out twice: as ImageDescription text and as the
                    ' UTF-16 XPTheme tag.
                    Case "dc:description", "xmp:description"
                        _Count += 2
                        tPage.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.ImageDescription, tKey.Value, Nothing, Nothing, Nothing))
                        tPage.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.XPTheme, System.Text.Encoding.Unicode.GetBytes(tKey.Value & vbNullChar), Nothing, Nothing, Nothing))
                    ' Keywords are gathered from the whole section, not from this key's value
                    ' alone.
                    Case "dc:subject", "xmp:keywords"
                        ' Stichwörter
                        _Count += 1
                        ' The array is always fetched under "dc:subject", also when the matched
                        ' key is "xmp:keywords"; the values are sorted before joining.
                        Dim tValues() As String = Sort(Section.KeyArray("dc:subject"), True)
                        ' Keywords are joined with semicolons, e.g. "beach", "sea" becomes
                        ' "beach;sea", then NUL-terminated and encoded as UTF-16.
                        tPage.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.XPKeyWord, System.Text.Encoding.Unicode.GetBytes(String.Join(";", tValues) & vbNullChar), Nothing, Nothing, Nothing))
                    Case "photoshop:headline", "xmp:headline"
                        _Count += 1
                        tPage.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.XPTitle, System.Text.Encoding.Unicode.GetBytes(tKey.Value & vbNullChar), Nothing, Nothing, Nothing))
                End Select
            Next
            If Not String.IsNullOrEmpty(tSet(0)) OrElse Not String.IsNullOrEmpty(tSet(1)) Then
                ' A blank rights slot becomes a single space so the title still sits after the
                ' separator; with only the title "Sunset" the value becomes " " NUL "Sunset".
                If String.IsNullOrEmpty(tSet(0)) Then tSet(0) = " "
                _Count += 1
                ' String.Join puts a NUL between the two parts, giving rights first and title
                ' second.
                tPage.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.Copyright, String.Join(vbNullChar, tSet), Nothing, Nothing, Nothing))
            End If
        End Sub


        ''' <summary>
        ''' Converts capture settings, dates and GPS keys; most go to the Exif IFD, GPS keys to the
        ''' GPS IFD, and unknown keys are tried by enum name.
        ''' </summary>
        Protected Sub GetExif(Section As INI.Section)
            Dim tKeys() As INI.Key = Section.Keys
            ' The Exif IFD must exist before GetIFDByDef is asked for it, so it is created here if
            ' missing.
            If Not _Tiff.ExifExists Then _Tiff.ExifCreate()
            Dim tExif As IFD = _Tiff.GetIFDByDef(IFDPos.ExifIFD)
            ' The GPS IFD may not exist yet; tGPS stays Nothing until a GPS key calls GPSCreate,
            ' so an image without GPS keys gets no GPS IFD.
            Dim tGPS As IFD = _Tiff.GetIFDByDef(IFDPos.GPSIFD)
            For iKey As Integer = 0 To tKeys.GetUpperBound(0)
                Dim tKey As INI.Key = tKeys(iKey)
                Select Case tKey.Name.ToLower
                    Case "exif:exposuretime"
                        _Count += 1
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.ExposureTime, tKey.Value, Nothing, Nothing, Nothing))
                    Case "exif:fnumber"
                        _Count += 1
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.FNumber, tKey.Value, Nothing, Nothing, Nothing))
                    Case "exif:exposureprogram" ' Belichtungs-Programm
                        _Count += 1
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.ExposureProgram, tKey.Value, Nothing, Nothing, Nothing))
                    ' Four different key names all map to the ISO speed tag.
                    Case "exif:isospeedratings", "exif:isospeedratings_", "exif:photographicsensitivity", "exif:iso"
                        ' ISO-Wert
                        _Count += 1
                        ' Values above 65535 are capped to 65535; e.g. 102400 is stored as 65535.
                        ' CInt throws on a value that is not numeric.
                        If CInt(tKey.Value) > 65535 Then
                            tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.ISOSpeedRatings, 65535, Nothing, Nothing, Nothing))
                        Else
                            tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.ISOSpeedRatings, tKey.Value, Nothing, Nothing, Nothing))
                        End If
                    Case "exif:exifversion"
                        _Count += 1
                        ' The version text is stored as its bytes in the system default encoding,
                        ' not as a string tag.
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.ExifVersion, System.Text.Encoding.Default.GetBytes(tKey.Value), Nothing, Nothing, Nothing))
                    Case "exif:datetimeoriginal"
                        _Count += 1
                        ' Original and digitized dates go through the same XMP-to-EXIF date
                        ' conversion as the creation date in GetTitle.
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.DateTimeOriginal, Picture.ConvertDateToExifDateTime(Types.UTCDateTime.FromString(tKey.Value, Dialog.Routinen.TimeBasics.DateTimeType.XMPFull).DateTime), Nothing, Nothing, Nothing))
                    Case "exif:datetimedigitized"
                        _Count += 1
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.DateTimeDigitized, Picture.ConvertDateToExifDateTime(Types.UTCDateTime.FromString(tKey.Value, Dialog.Routinen.TimeBasics.DateTimeType.XMPFull).DateTime), Nothing, Nothing, Nothing))
                    Case "exif:componentsconfiguration"
                        _Count += 1
                        Dim tSAr() As String = Section.KeyArray("exif:componentsconfiguration")
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.ComponentsConfiguration, tSAr, Nothing, Nothing, Nothing))
                    Case "exif:componentsconfiguration_"
                        _Count += 1
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.ComponentsConfiguration, tKey.Value.Split(" "c), Nothing, Nothing, Nothing))
                    Case "exif:exposurebiasvalue"
                        _Count += 1
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.ExposureBiasValue, tKey.Value, Nothing, Nothing, Nothing))
                    Case "exif:maxaperturevalue"
                        _Count += 1
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.MaxApertureValue, tKey.Value, Nothing, Nothing, Nothing))
                    Case "exif:meteringmode"
                        ' Messverfahren
                        _Count += 1
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.MeteringMode, tKey.Value, Nothing, Nothing, Nothing))
                    Case "exif:lightsource"
                        _Count += 1
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.LightSource, tKey.Value, Nothing, Nothing, Nothing))
                    Case "exif:flash"
                        ' Flash-Werte
                        _Count += 1
                        ' The flash tag is built from other keys of the same section; absent keys
                        ' fall back to False or 0 as given here, and the value of the exif:flash
                        ' key itself is not used.
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.Flash, Picture.CreateFlash(Section.KeyExt("exif:fired", False), Section.KeyExt("exif:mode", 0), Section.KeyExt("exif:function", 0), Section.KeyExt("exif:redeyemode", False), Section.KeyExt("exif:return", False)), Nothing, Nothing, Nothing))
                    Case "exif:focallength"
                        _Count += 1
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.FocalLength, tKey.Value, Nothing, Nothing, Nothing))
                    Case "exif:flashpixversion"
                        _Count += 1
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.FlashpixVersion, System.Text.Encoding.Default.GetBytes(tKey.Value), Nothing, Nothing, Nothing))
                    Case "exif:colorspace"
                        _Count += 1
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.ColorSpace, tKey.Value, Nothing, Nothing, Nothing))
                    Case "exif:pixelxdimension"
                        _Count += 1
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.PixelXDimension, tKey.Value, Nothing, Nothing, Nothing))
                    Case "exif:pixelydimension"
                        _Count += 1
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.PixelYDimension, tKey.Value, Nothing, Nothing, Nothing))
                    Case "exif:filesource"
                        _Count += 1
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.FileSource, tKey.Value, Nothing, Nothing, Nothing))
                    Case "exif:customrendered"
                        _Count += 1
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.CustomRendered, tKey.Value, Nothing, Nothing, Nothing))
                    Case "exif:exposuremode"
                        ' Automatik/manuell
                        _Count += 1
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.ExposureMode, tKey.Value, Nothing, Nothing, Nothing))
                    Case "exif:whitebalance"
                        _Count += 1
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.WhiteBalance, tKey.Value, Nothing, Nothing, Nothing))
                    Case "exif:digitalzoomratio"
                        _Count += 1
                        ' Any value containing "/0" is replaced by "0/1"; e.g. "4/0" is written as
                        ' "0/1", so the tag never gets that text.
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.DigitalZoomRatio, If(tKey.Value.Contains("/0"), "0/1", tKey.Value), Nothing, Nothing, Nothing))
                    Case "exif:scenecapturetype"
                        _Count += 1
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.SceneCaptureType, tKey.Value, Nothing, Nothing, Nothing))
                    Case "exif:gaincontrol"
                        _Count += 1
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.GainControl, tKey.Value, Nothing, Nothing, Nothing))
                    Case "exif:contrast"
                        _Count += 1
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.Contrast, tKey.Value, Nothing, Nothing, Nothing))
                    Case "exif:saturation"
                        _Count += 1
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.Saturation, tKey.Value, Nothing, Nothing, Nothing))
                    Case "exif:sharpness"
                        _Count += 1
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.Sharpness, tKey.Value, Nothing, Nothing, Nothing))
                    Case "exifex:lensserialnumber"
                        _Count += 1
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.LensSerialNumber, tKey.Value, Nothing, Nothing, Nothing))
                    ' A user comment yields two tags, hence the counter rises by 2.
                    Case "exif:usercomment", "xmp:usercomment"
                        _Count += 2
                        ' The Exif UserComment is built by a helper as Unicode and uses the Exif
                        ' IFD's byte order; the same text also goes to page 0 as UTF-16 XPComment.
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(Picture.ConvertStringToUserCommentTag(tKey.Value, Picture.UserCommentType.Unicode, tExif.ByteOrder)))
                        _Tiff.Page(0).TagAdd(New ConvertTo.ImportIFDTag(ExifTag.XPComment, System.Text.Encoding.Unicode.GetBytes(tKey.Value & vbNullChar), Nothing, Nothing, Nothing))
                    Case "exifex:isospeedlatitudeyyy", "exif:isospeedlatitudeyyy"
                        _Count += 1
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.ISOSpeedLatitudeyyy, tKey.Value, Nothing, Nothing, Nothing))
                    Case "exifex:isospeedlatitudezzz", "exif:isospeedlatitudezzz"
                        _Count += 1
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.ISOSpeedLatitudezzz, tKey.Value, Nothing, Nothing, Nothing))
                    Case "exifex:isospeed", "exif:isospeed"
                        _Count += 1
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.ISOSpeed, tKey.Value, Nothing, Nothing, Nothing))
                    Case "exifex:standardoutputsensitivity", "exif:standardoutputsensitivity"
                        _Count += 1
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.StandardOutputSensitivity, tKey.Value, Nothing, Nothing, Nothing))
                    Case "exifex:recommendedexposureindex", "exif:recommendedexposureindex"
                        _Count += 1
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.RecommendedExposureIndex, tKey.Value, Nothing, Nothing, Nothing))
                    Case "exif:subjectarea"
                        _Count += 1
                        ' Subject area values arrive space-separated and are split into an array.
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.SubjectArea, tKey.Value.Split(" "c), Nothing, Nothing, Nothing))
                    Case "exif:longituderef" ' GPS
                        _Count += 1
                        ' Länge des Wertes sicherstellen
                        Dim tBytes() As Byte = System.Text.Encoding.Default.GetBytes(tKey.Value.Replace(vbNullChar, ""))
                        ' Any length other than 4 bytes is replaced by a new array of four zero
                        ' bytes, since ReDim without Preserve discards the content.
                        If tBytes.Length <> 4 Then ReDim tBytes(3)
                        ' Creates the GPS IFD on first use and reloads the reference, so later GPS
                        ' keys in the loop reuse it.
                        If tGPS Is Nothing Then
                            ' Vorerst: GPS nur als GPSIFD exportierbar
                            _Tiff.GPSCreate()
                            tGPS = _Tiff.GetIFDByDef(IFDPos.GPSIFD)
                        End If
                        tGPS.TagAdd(New ConvertTo.ImportIFDTag(GPSTag.GPSVersionID, tBytes, Nothing, Nothing, Nothing))
                    Case "exif:gpslatitude"
                        _Count += 1
                        ' The XMP coordinate text is parsed into a latitude, whose rational form
                        ' and hemisphere letter become two tags.
                        Dim tValue As Types.Latitude = Types.GeoCoordinate.FromXMPValue(tKey.Value)
                        If tGPS Is Nothing Then
                            ' Vorerst: GPS nur als GPSIFD exportierbar
                            _Tiff.GPSCreate()
                            tGPS = _Tiff.GetIFDByDef(IFDPos.GPSIFD)
                        End If
                        tGPS.TagAdd(New ConvertTo.ImportIFDTag(GPSTag.GPSLatitude, tValue.toRational, Nothing, Nothing, Nothing))
                        ' The reference tag takes the hemisphere from the parsed value, so value
                        ' and reference always come from the same key.
                        tGPS.TagAdd(New ConvertTo.ImportIFDTag(GPSTag.GPSLatitudeRef, tValue.Sphere, Nothing, Nothing, Nothing))
                    Case "exif:gpslongitude"
                        _Count += 1
                        ' Longitude follows the same path, giving the coordinate and its east/west
                        ' reference.
                        Dim tValue As Types.Longitude = Types.GeoCoordinate.FromXMPValue(tKey.Value)
                        If tGPS Is Nothing Then
                            ' Vorerst: GPS nur als GPSIFD exportierbar
                            _Tiff.GPSCreate()
                            tGPS = _Tiff.GetIFDByDef(IFDPos.GPSIFD)
                        End If
                        tGPS.TagAdd(New ConvertTo.ImportIFDTag(GPSTag.GPSLongitude, tValue.toRational, Nothing, Nothing, Nothing))
                        tGPS.TagAdd(New ConvertTo.ImportIFDTag(GPSTag.GPSLongitudeRef, tValue.Sphere, Nothing, Nothing, Nothing))
                    ' Destination coordinates use the same parse-and-split pattern with the
                    ' destination tags.
                    Case "exif:gpsdestlatitude"
                        _Count += 1
                        Dim tValue As Types.Latitude = Types.GeoCoordinate.FromXMPValue(tKey.Value)
                        If tGPS Is Nothing Then
                            ' Vorerst: GPS nur als GPSIFD exportierbar
                            _Tiff.GPSCreate()
                            tGPS = _Tiff.GetIFDByDef(IFDPos.GPSIFD)
                        End If
                        tGPS.TagAdd(New ConvertTo.ImportIFDTag(GPSTag.GPSDestLatitude, tValue.toRational, Nothing, Nothing, Nothing))
                        tGPS.TagAdd(New ConvertTo.ImportIFDTag(GPSTag.GPSDestLatitudeRef, tValue.Sphere, Nothing, Nothing, Nothing))
                    Case "exif:gpsdestlongitude"
                        _Count += 1
                        Dim tValue As Types.Longitude = Types.GeoCoordinate.FromXMPValue(tKey.Value)
                        If tGPS Is Nothing Then
                            ' Vorerst: GPS nur als GPSIFD exportierbar
                            _Tiff.GPSCreate()
                            tGPS = _Tiff.GetIFDByDef(IFDPos.GPSIFD)
                        End If
                        tGPS.TagAdd(New ConvertTo.ImportIFDTag(GPSTag.GPSDestLongitude, tValue.toRational, Nothing, Nothing, Nothing))
                        tGPS.TagAdd(New ConvertTo.ImportIFDTag(GPSTag.GPSDestLongitudeRef, tValue.Sphere, Nothing, Nothing, Nothing))
                    Case "exif:gpstimestamp"
                        _Count += 1
                        ' The GPS time stamp is parsed in the standard XMP date-time form, not the
                        ' full form used for other dates.
                        Dim tTimeStamp = Types.UTCDateTime.FromString(tKey.Value, Dialog.Routinen.TimeBasics.DateTimeType.XMPStandard)
                        If tGPS Is Nothing Then
                            ' Vorerst: GPS nur als GPSIFD exportierbar
                            _Tiff.GPSCreate()
                            tGPS = _Tiff.GetIFDByDef(IFDPos.GPSIFD)
                        End If
                        Dim tUTCDate = tTimeStamp.DateTime
                        ' The date part goes into its own tag as "yyyy:MM:dd", e.g. "2020:05:17".
                        tGPS.TagAdd(New ConvertTo.ImportIFDTag(GPSTag.GPSDateStamp, tUTCDate.ToString("yyyy:MM:dd"), Nothing, Nothing, Nothing))
                        ' The time part is three rationals: hours, minutes and seconds.
                        Dim tValue(2) As Types.Bruch_UINT
                        tValue(0) = New Types.Bruch_UINT(tUTCDate.Hour)
                        tValue(1) = New Types.Bruch_UINT(tUTCDate.Minute)
                        ' Milliseconds become a fraction of a second; e.g. 14:05:30.250 gives 14,
                        ' 5 and 30.25.
                        tValue(2) = New Types.Bruch_UINT(tUTCDate.Second + tUTCDate.Millisecond / 1000)
                        tGPS.TagAdd(New ConvertTo.ImportIFDTag(GPSTag.GPSTimeStamp, tValue, Nothing, Nothing, Nothing))
                    ' The PDF title, dc:rights and PDF keyword keys are only written to the log
                    ' and add no tag or count.
                    Case "pdf:title"
                        Picture.ProtokollAppendText(vbTab & tKey.Name & vbTab & tKey.Value)
                    Case "dc:rights"
                        Picture.ProtokollAppendText(vbTab & tKey.Name & vbTab & tKey.Value)
                    Case "pdf:keywords", "pdf:subject"
                        Picture.ProtokollAppendText(vbTab & tKey.Name & vbTab & tKey.Value)
                    ' Keys not listed by name are handled by the shape of their name, checked in
                    ' this order; the first matching case wins.
                    Case Else
                        Select Case True
                            ' A name ending in ")" stands for one element of an array key; the
                            ' part before "(" is the base name, e.g. "SubjectArea(1)" gives
                            ' "SubjectArea".
                            Case tKey.Name.EndsWith(")")
                                Dim tName As String = tKey.Name.Split("("c)(0)
                                Dim tArray() As String = Section.KeyArray(tName)
                                Dim tTag As ExifTag
                                ' The base name is parsed case-insensitively as an ExifTag; names
                                ' that are not tag names are skipped without logging.
                                If [Enum].TryParse(tName, True, tTag) Then
                                    ' A tag that TagAdd rejects is written to the log instead of
                                    ' stopping the export.
                                    Try
                                        _Count += 1
                                        tExif.TagAdd(New ConvertTo.ImportIFDTag(tTag, tArray, Nothing, Nothing, Nothing))
                                    Catch
                                        Picture.ProtokollAppendText(vbTab & tKey.Name & vbTab & tKey.Value)
                                    End Try
                                End If
                            ' Because this check comes before the GPS check, a name like "GPSFoo_"
                            ' is ignored.
                            Case tKey.Name.EndsWith("_")
                                ' Wert ohne eigenständige Bedeutung
                            Case tKey.Name.StartsWith("GPS", StringComparison.OrdinalIgnoreCase)
                                Dim tTag As GPSTag
                                If [Enum].TryParse(tKey.Name.Substring(3), True, tTag) Then
                                    If tGPS Is Nothing Then
                                        ' Vorerst: GPS nur als GPSIFD exportierbar
                                        _Tiff.GPSCreate()
                                        tGPS = _Tiff.GetIFDByDef(IFDPos.GPSIFD)
                                    End If
                                    Try
                                        _Count += 1
                                        tGPS.TagAdd(New ConvertTo.ImportIFDTag(tTag, tKey.Value, Nothing, Nothing, Nothing))
                                    Catch
                                        Picture.ProtokollAppendText(vbTab & tKey.Name & vbTab & tKey.Value)
                                    End Try
                                End If
                            ' Names starting with "exif_" are deliberately passed over.
                            Case tKey.Name.StartsWith("exif_", StringComparison.OrdinalIgnoreCase)

                            ' Any other name is tried as a whole as an ExifTag and written to the
                            ' Exif IFD with its single value.
                            Case Else
                                Dim tTag As ExifTag
                                If [Enum].TryParse(tKey.Name, True, tTag) Then
                                    Try
                                        _Count += 1
                                        tExif.TagAdd(New ConvertTo.ImportIFDTag(tTag, tKey.Value, Nothing, Nothing, Nothing))
                                    Catch
                                        Picture.ProtokollAppendText(vbTab & tKey.Name & vbTab & tKey.Value)
                                    End Try
                                End If
                        End Select
                End Select
            Next

        End Sub


        ''' <summary>
        ''' Converts camera-body and lens keys from the camera section into the Exif IFD, plus the
        ''' image number on page 0.
        ''' </summary>
        Protected Sub GetExifAux(Section As INI.Section)
            Dim tKeys() As INI.Key = Section.Keys
            If Not _Tiff.ExifExists Then _Tiff.ExifCreate()
            Dim tExif As IFD = _Tiff.GetIFDByDef(IFDPos.ExifIFD)
            For iKey As Integer = 0 To tKeys.GetUpperBound(0)
                Dim tKey As INI.Key = tKeys(iKey)
                Select Case tKey.Name.ToLower
                    Case "aux:serialnumber"
                        _Count += 1
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.CameraSerialNumber, tKey.Value, Nothing, Nothing, Nothing))

                    Case "aux:lens"
                        ' Reads the lens values as an array; positions 0 to 3 are read as
                        ' rationals.
                        Dim tS() As String = Section.KeyArray("aux:lens")
                        Dim tValue(3) As Types.Bruch_UINT
                        For i As Integer = 0 To 3
                            ' A part that does not parse becomes a default rational instead of
                            ' aborting the tag.
                            If Not Types.Bruch.TryParse(tS(i), tValue(i)) Then
                                tValue(i) = New Types.Bruch_UINT
                            End If
                        Next
                        _Count += 1
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.LensSpecification, tValue, Nothing, Nothing, Nothing))

                    ' Lens data given as one space-separated string of four rationals.
                    Case "aux:lensinfo"
                        ' Foto-Objektiv Daten
                        Try
                            Dim tS() As String = tKey.Value.Split(" "c)
                            Dim tValue(3) As Types.Bruch_UINT

                            ' Fewer than four parts throw an index error, which the Catch
                            ' swallows, so no tag is added.
                            For i As Integer = 0 To 3
                                If Not Types.Bruch.TryParse(tS(i), tValue(i)) Then
                                    tValue(i) = New Types.Bruch_UINT
                                End If
                            Next

                            ' The counter rises only after all four parts are read, so a failed
                            ' parse leaves the count unchanged.
                            _Count += 1
                            tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.LensSpecification, tValue, Nothing, Nothing, Nothing))
                        Catch

                        End Try

                    Case "exif:lensmodel"
                        _Count += 1
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.LensModel, tKey.Value, Nothing, Nothing, Nothing))

                    Case "exifex:cameraownername"
                        _Count += 1
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.CameraOwnerName, tKey.Value, Nothing, Nothing, Nothing))

                    ' Subject distance text may carry a trailing part in parentheses.
                    Case "exif:subjectdistance"
                        Dim tValue As String = tKey.Value
                        _Count += 1
                        ' Only the text before "(" is kept; e.g. "5/2 (2.5 m)" becomes "5/2 ",
                        ' with the trailing space kept.
                        If tValue.Contains("(") Then
                            tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.SubjectDistance, tValue.Split("("c)(0), Nothing, Nothing, Nothing))
                        Else
                            tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.SubjectDistance, tValue, Nothing, Nothing, Nothing))
                        End If

                    ' The image number goes to page 0, not to the Exif IFD.
                    Case "aux:imagenumber"
                        _Count += 1
                        _Tiff.Page(0).TagAdd(New ConvertTo.ImportIFDTag(ExifTag.ImageNumber, tKey.Value, Nothing, Nothing, Nothing))

                    Case "exif:flashenergy"
                        _Count += 1
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.FlashEnergy, tKey.Value, Nothing, Nothing, Nothing))
                End Select
            Next
        End Sub


        ''' <summary>
        ''' Writes extended lens and body data into the Exif IFD and the Microsoft Photo rating onto
        ''' page 0.
        ''' </summary>
        Protected Sub GetExifExif(Section As INI.Section)
            Dim tKeys() As INI.Key = Section.Keys
            If Not _Tiff.ExifExists Then _Tiff.ExifCreate()
            Dim tExif As IFD = _Tiff.GetIFDByDef(IFDPos.ExifIFD)
            For iKey As Integer = 0 To tKeys.GetUpperBound(0)
                Dim tKey As INI.Key = tKeys(iKey)
                Select Case tKey.Name.ToLower
                    ' The body serial number feeds the same CameraSerialNumber tag as
                    ' aux:serialnumber in GetExifAux.
                    Case "exifex:bodyserialnumber"
                        _Count += 1
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.CameraSerialNumber, tKey.Value, Nothing, Nothing, Nothing))
                    Case "exifex:lensmake"
                        _Count += 1
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.LensMake, tKey.Value, Nothing, Nothing, Nothing))
                    Case "exifex:lensmodel"
                        _Count += 1
                        tExif.TagAdd(New ConvertTo.ImportIFDTag(ExifTag.LensModel, tKey.Value, Nothing, Nothing, Nothing))
                    ' This rating goes to the RatingPercent tag, separate from the Rating tag
                    ' written in GetTitle.
                    Case "microsoftphoto:rating"
                        _Count += 1
                        _Tiff.Page(0).TagAdd(New ConvertTo.ImportIFDTag(ExifTag.RatingPercent, tKey.Value, Nothing, Nothing, Nothing))
                End Select
            Next
        End Sub

    End Class
End Namespace
