Imports RenraRia.Tools
Imports IxteRio.FileTagger
Imports RenraRia.Picture
Imports RenraRia.Types
Imports RenraRia

Partial Public Class frmProcess
    Inherits Form

#Region "TAG VARIABLES"

    ''' <summary>
    ''' Replace tag variables in a file name or folder with the value of the tags in the file.
    ''' </summary>
    ''' <param name="SourceText">Text to replace variables in.</param>
    ''' <param name="ExifData">Exif tags to translate from tag variables.</param>
    ''' <param name="IptcData">IPTC tags to get values from.</param>
    ''' <param name="FilePath">Path of file where text to be replaced in is from.</param>
    Public Function ReplaceTagVars(SourceText As String, Optional ExifData As Tiff = Nothing, Optional IptcData As IPTC = Nothing, Optional FilePath As String = "") As String
        ' HasExif gates almost every Exif-based variable. Without it those variables are skipped
        ' and their bare names stay in the output.
        Dim HasExif As Boolean = False 'If Exif Tags are being passed through.
        Dim HasIptc As Boolean = False 'If IPTC Tags are being passed through.

        If Not ExifData Is Nothing Then
            HasExif = True
        End If
        If Not IptcData Is Nothing Then
            HasIptc = True
        End If

        ' A Nothing source gives an empty string. The split below turns "IMG_%a%_%b%" into "IMG_",
        ' "a", "_", "b", "", which puts the variables at the odd indexes. Text with no percent
        ' sign is returned unchanged, but a single percent sign already gives two parts and is
        ' processed.
        If SourceText Is Nothing Then Return ""

        'Split the original text up by "%". All the odd sections of the array after the split are tag variables.
        Dim Parts As String() = SourceText.Split(New Char() {"%"c})
        'If the file name/path has no tag variables, return the original value
        If Parts.Length < 2 Then Return SourceText

        'Search the descriptions for tag variables
        Dim exifsubTiff As IFD = Nothing
        ' exifsubTiff holds the Exif sub-IFD reached through the pointer tag of IFD0. It stays
        ' Nothing when the pointer is absent, and every case that reads it then skips with
        ' Continue For.
        If HasExif Then
            If ExifData.Page(0).TagExists(ExifTag.ExifIFDPointer) Then
                exifsubTiff = ExifData.Page(0).Tag(ExifTag.ExifIFDPointer).Value
            End If
        End If
        ' y1 is reused by every case for the tag currently being read.
        Dim y1 As IFDTag
        ' Stepping by two passes over the literal text at even indexes, which is copied into the
        ' result untouched.
        For n As Integer = 1 To Parts.GetUpperBound(0) Step 2 'Only the odd values will be a Tag Variable. Tag variables will be surrounded by "%"
            ' Only the lowercased copy is matched. Parts(n) keeps its original casing, and that
            ' text survives when a case continues without replacing it.
            Dim tagVar As String = Parts(n).ToLower()
            Select Case tagVar
                ' Each fixed variable below reads one tag. A missing tag gives NoTagValue, while
                ' missing Exif data leaves the part as written, so the name appears in the result
                ' without its percent signs. This case reads the Software tag of IFD0, cut at its
                ' first NUL, and a conversion error also gives NoTagValue.
                Case VariableNames.exifMake
                    If HasExif Then
                        y1 = ExifData.Page(0).Tag(ExifTag.Software)
                        If Not y1 Is Nothing Then
                            Try
                                Parts(n) = TextExtension.ASCIIZ(y1.Value)
                            Catch
                                Parts(n) = VariableNames.NoTagValue
                            End Try
                        Else
                            Parts(n) = VariableNames.NoTagValue
                        End If
                    Else
                        Continue For
                    End If
                Case VariableNames.exifModel
                    If HasExif Then
                        ' Reads the Artist tag of IFD0. Unlike the case above, an exception from
                        ' ASCIIZ is not caught here and propagates to the caller.
                        y1 = ExifData.Page(0).Tag(ExifTag.Artist)
                        If Not y1 Is Nothing Then
                            Parts(n) = TextExtension.ASCIIZ(y1.Value)
                        Else
                            Parts(n) = VariableNames.NoTagValue
                        End If
                    Else
                        Continue For
                    End If
                ' The three date variants parse DateTimeOriginal with exifDateFromString and
                ' format it with the current culture's general, short date or short time pattern.
                ' None of them catches a parse failure, so a malformed date throws out of this
                ' function.
                Case VariableNames.exifDate
                    If HasExif AndAlso Not exifsubTiff Is Nothing Then
                        y1 = exifsubTiff.Tag(ExifTag.DateTimeOriginal)
                        If Not y1 Is Nothing Then
                            Parts(n) = FormatDateTime(exifDateFromString(y1.Value), DateFormat.GeneralDate)
                        Else
                            Parts(n) = VariableNames.NoTagValue
                        End If
                    Else
                        Continue For
                    End If
                Case VariableNames.exifShortDate
                    If HasExif AndAlso Not exifsubTiff Is Nothing Then
                        y1 = exifsubTiff.Tag(ExifTag.DateTimeOriginal)
                        If Not y1 Is Nothing Then
                            Parts(n) = FormatDateTime(exifDateFromString(y1.Value), DateFormat.ShortDate)
                        Else
                            Parts(n) = VariableNames.NoTagValue
                        End If
                    Else
                        Continue For
                    End If
                Case VariableNames.exifShortTime
                    If HasExif AndAlso Not exifsubTiff Is Nothing Then
                        y1 = exifsubTiff.Tag(ExifTag.DateTimeOriginal)
                        If Not y1 Is Nothing Then
                            Parts(n) = FormatDateTime(exifDateFromString(y1.Value), DateFormat.ShortTime)
                        Else
                            Parts(n) = VariableNames.NoTagValue
                        End If
                    Else
                        Continue For
                    End If
                Case VariableNames.exifColorSpace
                    If HasExif Then
                        y1 = ExifData.Page(0).Tag(ExifTag.Copyright)
                        If Not y1 Is Nothing Then
                            Parts(n) = Split(y1.Value, vbNullChar)(0)
                        Else
                            Parts(n) = VariableNames.NoTagValue
                        End If
                    Else
                        Continue For
                    End If
                Case VariableNames.exifOriginalName
                    If HasExif Then
                        y1 = ExifData.Page(0).Tag(ExifTag.Copyright)
                        If Not y1 Is Nothing Then
                            ' Takes the text after the first NUL. With no NUL the variable is kept
                            ' as "$name$", the same form used for unknown variables.
                            If InStr(y1.Value, vbNullChar) > 0 Then
                                Parts(n) = Split(y1.Value, vbNullChar)(1)
                            Else
                                Parts(n) = "$" & Parts(n) & "$"
                            End If
                        Else
                            Parts(n) = VariableNames.NoTagValue
                        End If
                    Else
                        Continue For
                    End If
                Case VariableNames.exifSoftware
                    If HasExif Then
                        ' Reads the ImageDescription tag of IFD0, cut at its first NUL.
                        y1 = ExifData.Page(0).Tag(ExifTag.ImageDescription)
                        If Not y1 Is Nothing Then
                            Parts(n) = TextExtension.ASCIIZ(y1.Value)
                        Else
                            Parts(n) = VariableNames.NoTagValue
                        End If
                    Else
                        Continue For
                    End If
                Case VariableNames.exifArtist
                    If HasExif AndAlso Not exifsubTiff Is Nothing Then
                        ' The next cases read text tags from the Exif sub-IFD and trim surrounding
                        ' spaces after cutting at the first NUL. This one reads CameraOwnerName.
                        y1 = exifsubTiff.Tag(ExifTag.CameraOwnerName)
                        If Not y1 Is Nothing Then
                            Parts(n) = TextExtension.ASCIIZ(y1.Value).Trim()
                        Else
                            Parts(n) = VariableNames.NoTagValue
                        End If
                    Else
                        Continue For
                    End If
                '---------- EXIF TAGS ------------
                Case VariableNames.exifCameraOwner
                    If HasExif AndAlso Not exifsubTiff Is Nothing Then
                        ' Reads BodySerialNumber from the sub-IFD.
                        y1 = exifsubTiff.Tag(ExifTag.BodySerialNumber)
                        If Not y1 Is Nothing Then
                            Parts(n) = TextExtension.ASCIIZ(y1.Value).Trim()
                        Else
                            Parts(n) = VariableNames.NoTagValue
                        End If
                    Else
                        Continue For
                    End If
                Case VariableNames.exifBodySerialNum
                    ' This case does not check HasExif and passes ExifData to TranslateExif2String
                    ' as given, with an empty name and -1. A Nothing result becomes NoTagValue.
                    Parts(n) = CStr(TranslateExif2String(ExifData, "", -1))
                    If Parts(n) Is Nothing Then
                        Parts(n) = VariableNames.NoTagValue
                    End If
                Case VariableNames.exifLensSpec
                    If HasExif AndAlso Not exifsubTiff Is Nothing Then
                        ' This case and the next two read, in order, LensMake, LensModel and
                        ' LensSerialNumber from the sub-IFD.
                        y1 = exifsubTiff.Tag(ExifTag.LensMake)
                        If Not y1 Is Nothing Then
                            Parts(n) = TextExtension.ASCIIZ(y1.Value).Trim()
                        Else
                            Parts(n) = VariableNames.NoTagValue
                        End If
                    Else
                        Continue For
                    End If
                Case VariableNames.exifLensMake
                    If HasExif AndAlso Not exifsubTiff Is Nothing Then
                        y1 = exifsubTiff.Tag(ExifTag.LensModel)
                        If Not y1 Is Nothing Then
                            Parts(n) = TextExtension.ASCIIZ(y1.Value).Trim()
                        Else
                            Parts(n) = VariableNames.NoTagValue
                        End If
                    Else
                        Continue For
                    End If
                Case VariableNames.exifLensModel
                    If HasExif AndAlso Not exifsubTiff Is Nothing Then
                        y1 = exifsubTiff.Tag(ExifTag.LensSerialNumber)
                        If Not y1 Is Nothing Then
                            Parts(n) = TextExtension.ASCIIZ(y1.Value).Trim()
                        Else
                            Parts(n) = VariableNames.NoTagValue
                        End If
                    Else
                        Continue For
                    End If
                'GetLensData - Get Lens Correction Data
                Case VariableNames.exifLensData
                    If HasExif AndAlso Not exifsubTiff Is Nothing Then
                        ' FocalLengthIn35mmFilm is preferred and used as its text. Only when it is
                        ' absent is the actual focal length scaled by a crop factor looked up for
                        ' the camera.
                        y1 = exifsubTiff.Tag(ExifTag.FocalLengthIn35mmFilm)
                        If y1 Is Nothing Then
                            y1 = exifsubTiff.Tag(ExifTag.FocalLength)
                            If y1 Is Nothing Then
                                Parts(n) = VariableNames.NoTagValue
                            Else
                                ' FocalLength is a rational (Bruch) converted to a Double, so 50/1
                                ' gives 50.0.
                                Dim focalLength As Double = CType(y1.Value, Bruch).ToDouble()
                                Dim lensmodel As String = ""
                                'Get the normal sensor size data
                                Dim miscIfd0 As IFD = ExifData.Page(0)
                                y1 = miscIfd0.Tag(ExifTag.Make)
                                If Not y1 Is Nothing Then
                                    ' The lookup key is "Make/Model", with form feeds and vertical
                                    ' tabs replaced by "!" and each part cut at its first NUL. If
                                    ' only Model exists, the key starts with "/".
                                    lensmodel = CStr(y1.Value).Replace(ControlChars.FormFeed, "!").Replace(ControlChars.VerticalTab, "!").Split(ControlChars.NullChar)(0)
                                End If
                                y1 = miscIfd0.Tag(ExifTag.Model)
                                If Not y1 Is Nothing Then
                                    lensmodel &= "/" & CStr(y1.Value).Replace(ControlChars.FormFeed, "!").Replace(ControlChars.VerticalTab, "!").Split(ControlChars.NullChar)(0)
                                End If
                                miscIfd0 = Nothing

                                If String.IsNullOrEmpty(lensmodel) Then
                                    Parts(n) = VariableNames.NoTagValue
                                Else
                                    'Look up camera body data
                                    Dim lensdata As INI.Section = RenraRia.Camera.LensDataSettings.LensData()
                                    ' KeyExt looks up the trimmed key with "" as its default. An
                                    ' unlisted camera therefore gives defaultBlank, not
                                    ' NoTagValue.
                                    Dim factor As String = lensdata.KeyExt(lensmodel.Trim, "")
                                    If String.IsNullOrEmpty(factor) Then
                                        Parts(n) = VariableNames.defaultBlank
                                    Else
                                        ' Val reads the factor text, which is multiplied by the
                                        ' focal length and rounded with Math.Round's default
                                        ' to-even rule. Factor 1.6 with 50 gives 80, and factor
                                        ' 1.5 with 15 gives 22.5, which rounds to 22. Text Val
                                        ' cannot read counts as 0.
                                        Parts(n) = Math.Round(Val(factor) * focalLength, 0).ToString
                                    End If
                                    lensdata = Nothing
                                End If
                            End If
                        Else
                            Parts(n) = TextExtension.ASCIIZ(y1.Value).Trim()
                        End If
                    Else
                        Continue For
                    End If
                Case VariableNames.exifYear
                    If HasExif AndAlso Not exifsubTiff Is Nothing Then
                        y1 = exifsubTiff.Tag(ExifTag.DateTimeOriginal)
                        If Not y1 Is Nothing Then
                            ' Takes the first four characters of DateTimeOriginal, which in the
                            ' Exif "YYYY:MM:DD HH:MM:SS" layout hold the year.
                            Parts(n) = Strings.Left(y1.Value, 4)
                        Else
                            Parts(n) = VariableNames.NoTagValue
                        End If
                    Else
                        Continue For
                    End If
                Case VariableNames.exifMonth
                    If HasExif AndAlso Not exifsubTiff Is Nothing Then
                        y1 = exifsubTiff.Tag(ExifTag.DateTimeOriginal)
                        If Not y1 Is Nothing Then
                            ' The month, day and hour variants copy two raw characters from fixed
                            ' 1-based positions 3, 6 and 9 of the stored string, without parsing
                            ' it.
                            Parts(n) = Mid(y1.Value, 3, 2)
                        Else
                            Parts(n) = VariableNames.NoTagValue
                        End If
                    Else
                        Continue For
                    End If
                Case VariableNames.exifDay
                    If HasExif AndAlso Not exifsubTiff Is Nothing Then
                        y1 = exifsubTiff.Tag(ExifTag.DateTimeOriginal)
                        If Not y1 Is Nothing Then
                            Parts(n) = Mid(y1.Value, 6, 2)
                        Else
                            Parts(n) = VariableNames.NoTagValue
                        End If
                    Else
                        Continue For
                    End If
                Case VariableNames.exifHour
                    If HasExif AndAlso Not exifsubTiff Is Nothing Then
                        y1 = exifsubTiff.Tag(ExifTag.DateTimeOriginal)
                        If Not y1 Is Nothing Then
                            Parts(n) = Mid(y1.Value, 9, 2)
                        Else
                            Parts(n) = VariableNames.NoTagValue
                        End If
                    Else
                        Continue For
                    End If
                Case VariableNames.exifMinute
                    If HasExif AndAlso Not exifsubTiff Is Nothing Then
                        y1 = exifsubTiff.Tag(ExifTag.DateTimeOriginal)
                        If Not y1 Is Nothing Then
                            ' Minute and second format the parsed date with a FormatConstants
                            ' pattern. Unlike the date variants, a parse failure here is caught
                            ' and gives NoTagValue.
                            Try
                                Parts(n) = Format(exifDateFromString(y1.Value), FormatConstants.Minute)
                            Catch
                                Parts(n) = VariableNames.NoTagValue
                            End Try
                        Else
                            Parts(n) = VariableNames.NoTagValue
                        End If
                    Else
                        Continue For
                    End If
                Case VariableNames.exifSecond
                    If HasExif AndAlso Not exifsubTiff Is Nothing Then
                        y1 = exifsubTiff.Tag(ExifTag.DateTimeOriginal)
                        If Not y1 Is Nothing Then
                            Try
                                Parts(n) = Format(exifDateFromString(y1.Value), FormatConstants.Second)
                            Catch
                                Parts(n) = VariableNames.NoTagValue
                            End Try
                        Else
                            Parts(n) = VariableNames.NoTagValue
                        End If
                    Else
                        Continue For
                    End If
                Case VariableNames.exifWeek
                    If HasExif AndAlso Not exifsubTiff Is Nothing Then
                        y1 = exifsubTiff.Tag(ExifTag.DateTimeOriginal)
                        If Not y1 Is Nothing Then
                            Try
                                ' DatePart's defaults start weeks on Sunday and make the week
                                ' holding January 1 week 1, so 1 January is always week 1.
                                Parts(n) = DatePart(DateInterval.WeekOfYear, exifDateFromString(y1.Value)).ToString
                            Catch
                                Parts(n) = VariableNames.NoTagValue
                            End Try
                        Else
                            Parts(n) = VariableNames.NoTagValue
                        End If
                    Else
                        Continue For
                    End If
                Case VariableNames.exifYear2
                    If HasExif AndAlso Not exifsubTiff Is Nothing Then
                        y1 = exifsubTiff.Tag(ExifTag.DateTimeOriginal)
                        If Not y1 Is Nothing Then
                            Try
                                ' Unlike exifYear, this parses the full date, so a malformed value
                                ' gives NoTagValue instead of raw characters.
                                Parts(n) = DatePart(DateInterval.Year, exifDateFromString(y1.Value)).ToString
                            Catch
                                Parts(n) = VariableNames.NoTagValue
                            End Try
                        Else
                            Parts(n) = VariableNames.NoTagValue
                        End If
                    Else
                        Continue For
                    End If
                Case VariableNames.exifQuarter
                    If HasExif AndAlso Not exifsubTiff Is Nothing Then
                        y1 = exifsubTiff.Tag(ExifTag.DateTimeOriginal)
                        If Not y1 Is Nothing Then
                            Try
                                ' Quarters are three-month blocks, so a May date gives 2.
                                Parts(n) = DatePart(DateInterval.Quarter, exifDateFromString(y1.Value)).ToString
                            Catch
                                Parts(n) = VariableNames.NoTagValue
                            End Try
                        Else
                            Parts(n) = VariableNames.NoTagValue
                        End If
                    Else
                        Continue For
                    End If
                '---------- END EXIF TAGS ------------
                '---------- File Variables ------------
                Case VariableNames.fileParentName
                    ' FilePath defaults to an empty string, but passing Nothing explicitly makes
                    ' this Length check throw. The file cases do not depend on Exif data.
                    If FilePath.Length > 0 Then
                        ' GetFileName returns the last path segment: "C:\a\b.jpg" gives "b.jpg".
                        ' The next cases give "b" and ".jpg", and the path case returns FilePath
                        ' unchanged.
                        Parts(n) = IO.Path.GetFileName(FilePath)
                    Else
                        Parts(n) = VariableNames.NoTagValue
                    End If
                Case VariableNames.fileParentNameNoExtension
                    If FilePath.Length > 0 Then
                        Parts(n) = IO.Path.GetFileNameWithoutExtension(FilePath)
                    Else
                        Parts(n) = VariableNames.NoTagValue
                    End If
                Case VariableNames.fileParentExtension
                    If FilePath.Length > 0 Then
                        Parts(n) = IO.Path.GetExtension(FilePath)
                    Else
                        Parts(n) = VariableNames.NoTagValue
                    End If
                Case VariableNames.fileParentPath
                    If FilePath.Length > 0 Then
                        Parts(n) = FilePath
                    Else
                        Parts(n) = VariableNames.NoTagValue
                    End If
                Case VariableNames.fileProductName
                    ' Product name and version come from the running application's assembly
                    ' attributes.
                    Parts(n) = Application.ProductName
                Case VariableNames.fileProductVersion
                    Parts(n) = Application.ProductVersion
                Case VariableNames.fileBackslash
                    ' Lets a template produce a literal backslash or vertical bar through a
                    ' variable; the Char converts to a one-character String.
                    Parts(n) = "\"c
                Case VariableNames.fileBlankValue, VariableNames.fileBlankValue2
                    Parts(n) = VariableNames.defaultBlank
                Case VariableNames.fileVerticalBar
                    Parts(n) = "|"c
                Case Else
                    ' Any other name is parsed as a dotted path and resolved through
                    ' _ExifTranslate. This happens only when the name contains varSplitChar, a
                    ' translator exists and Exif data was passed. Otherwise, and on every Exit
                    ' Select below, it falls through to the unknown-variable handling at the end.
                    If Not _ExifTranslate Is Nothing AndAlso Parts(n).Contains(VariableNames.varSplitChar) AndAlso HasExif Then
                        ''PURPOSE: Parse an Exif Tag as defined in the Tag Variable File
                        Dim ar1 As String() = Parts(n).Split("."c)
                        ' The first segment chooses the tag group: maker notes, IFD0, the Exif
                        ' sub-IFD, interoperability, GPS or IPTC.
                        Select Case ar1(0).ToLower()
                            Case VariableNames.makerNote
                                ' Maker-note paths need at least five segments: prefix, make,
                                ' model, numeric index and tag name, optionally followed by a trim
                                ' mode and a fallback. Shorter paths or a non-numeric index are
                                ' handled as unknown.
                                If ar1.Length < 5 Then Exit Select
                                If Not IsNumeric(ar1(3)) Then Exit Select
                                Dim makerIfd0 As IFD = ExifData.Page(0)
                                y1 = makerIfd0.Tag(ExifTag.Make)
                                If Not y1 Is Nothing Then
                                    ' The make segment must equal the Make tag of IFD0 with
                                    ' varSplitChar removed. On a mismatch the seventh segment, if
                                    ' any, is the fallback, with "+" meaning NoTagValue; without
                                    ' it NoTagValue is used.
                                    If y1.Value.ToString().Replace(VariableNames.varSplitChar, "") = ar1(1) Then
                                        If exifsubTiff Is Nothing Then
                                            Parts(n) = VariableNames.NoTagValue
                                        Else
                                            ' The maker-note value is read only when the Exif
                                            ' sub-IFD exists and the model segment is "+" (any
                                            ' model) or equals the Model tag of IFD0 with
                                            ' varSplitChar removed.
                                            y1 = makerIfd0.Tag(ExifTag.Model)
                                            If y1 Is Nothing Then
                                                Parts(n) = VariableNames.NoTagValue
                                            ElseIf ar1(2) = "+" OrElse y1.Value.ToString().Replace(VariableNames.varSplitChar, "") = ar1(2) Then
                                                ' A Nothing result takes the fallback segment when
                                                ' present, with "+" meaning NoTagValue, and
                                                ' defaultBlank otherwise. A value that is found is
                                                ' then shaped by the optional trim segment.
                                                Parts(n) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.MakerNotes, ar1(4), CInt(ar1(3)), True)
                                                If Parts(n) Is Nothing Then
                                                    If ar1.Length > 6 Then
                                                        If String.IsNullOrEmpty(Parts(n)) Then
                                                            If ar1(6) = "+" Then
                                                                Parts(n) = VariableNames.NoTagValue
                                                            Else
                                                                Parts(n) = ar1(6)
                                                            End If
                                                        End If
                                                    Else
                                                        Parts(n) = VariableNames.defaultBlank
                                                    End If
                                                    Continue For
                                                End If
                                                If ar1.Length > 5 Then
                                                    Select Case ar1(5).ToLower()
                                                        Case VariableNames.trunc
                                                            Parts(n) = Parts(n).Trim()
                                                        Case VariableNames.truncComma
                                                            Parts(n) = Parts(n).Split(ControlChars.NullChar)(0)
                                                        Case VariableNames.truncSpace
                                                            Parts(n) = Parts(n).TrimEnd(" "c)
                                                        Case VariableNames.truncLeadingSpace
                                                            Parts(n) = Parts(n).TrimStart(" "c)
                                                    End Select
                                                End If
                                            Else
                                                ' On a model mismatch the same fallback rule
                                                ' applies, but with defaultBlank when there is no
                                                ' fallback segment.
                                                If ar1.Length > 6 Then
                                                    If ar1(6) = "+" Then
                                                        Parts(n) = VariableNames.NoTagValue
                                                    Else
                                                        Parts(n) = ar1(6)
                                                    End If
                                                Else
                                                    Parts(n) = VariableNames.defaultBlank
                                                End If
                                                Continue For
                                            End If
                                        End If
                                    Else
                                        If ar1.Length > 6 Then
                                            If ar1(6) = "+" Then
                                                Parts(n) = VariableNames.NoTagValue
                                            Else
                                                Parts(n) = ar1(6)
                                            End If
                                        Else
                                            Parts(n) = VariableNames.NoTagValue
                                        End If
                                        Continue For
                                    End If
                                End If
                                ' When IFD0 has no Make tag, none of the branches above assign, so
                                ' the part keeps its original text without percent signs.
                                makerIfd0 = Nothing
                                Continue For
                            Case VariableNames.exif
                                ' The segment count selects the form. Two segments name a tag read
                                ' at index 0, three add a leading numeric index, four add a trim
                                ' mode and five add a fallback. More segments, or a non-numeric
                                ' index, go to unknown handling. For example,
                                ' "<exif>.0.<tag>.<trunc>" with the value " x " gives "x".
                                Select Case ar1.Length
                                    Case 2
                                        ' In the two-, three- and four-segment forms a missing tag
                                        ' gives defaultBlank.
                                        Parts(n) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.IFD, ar1(1), 0, True)
                                        If Parts(n) Is Nothing Then Parts(n) = VariableNames.defaultBlank
                                        Continue For
                                    Case 3
                                        If Not IsNumeric(ar1(1)) Then Exit Select
                                        Parts(n) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.IFD, ar1(2), CInt(ar1(1)), True)
                                        If Parts(n) Is Nothing Then Parts(n) = VariableNames.defaultBlank
                                        Continue For
                                    Case 4
                                        If Not IsNumeric(ar1(1)) Then Exit Select
                                        Parts(n) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.IFD, ar1(2), CInt(ar1(1)), True)
                                        If Parts(n) Is Nothing Then
                                            Parts(n) = VariableNames.defaultBlank
                                            Continue For
                                        End If
                                        ' trunc trims both ends, truncComma keeps the text before
                                        ' the first NUL, truncSpace trims trailing spaces and
                                        ' truncLeadingSpace trims leading ones. Any other mode
                                        ' leaves the value as read, and the same set recurs in the
                                        ' groups below.
                                        Select Case ar1(3).ToLower()
                                            Case VariableNames.trunc
                                                Parts(n) = Parts(n).Trim()
                                            Case VariableNames.truncComma
                                                Parts(n) = Parts(n).Split(ControlChars.NullChar)(0)
                                            Case VariableNames.truncSpace
                                                Parts(n) = Parts(n).TrimEnd(" "c)
                                            Case VariableNames.truncLeadingSpace
                                                Parts(n) = Parts(n).TrimStart(" "c)
                                        End Select
                                        Continue For
                                    Case 5
                                        If Not IsNumeric(ar1(1)) Then Exit Select
                                        Parts(n) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.IFD, ar1(2), CInt(ar1(1)), True)
                                        If Parts(n) Is Nothing Then
                                            ' In the five-segment form a missing tag gives the
                                            ' fallback segment, with "+" standing for NoTagValue.
                                            If ar1(4) = "+" Then
                                                Parts(n) = VariableNames.NoTagValue
                                            Else
                                                Parts(n) = ar1(4)
                                            End If
                                            Continue For
                                        End If
                                        Select Case ar1(3).ToLower()
                                            Case VariableNames.trunc
                                                Parts(n) = Parts(n).Trim()
                                            Case VariableNames.truncComma
                                                Parts(n) = Parts(n).Split(ControlChars.NullChar)(0)
                                            Case VariableNames.truncSpace
                                                Parts(n) = Parts(n).TrimEnd(" "c)
                                            Case VariableNames.truncLeadingSpace
                                                Parts(n) = Parts(n).TrimStart(" "c)
                                        End Select
                                        Continue For
                                End Select
                            ' Follows the same segment rules as the IFD0 group, resolved against
                            ' the Exif definition list.
                            Case VariableNames.exifSub
                                Select Case ar1.Length
                                    Case 2
                                        Parts(n) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.Exif, ar1(1), 0, True)
                                        If Parts(n) Is Nothing Then Parts(n) = VariableNames.defaultBlank
                                        Continue For
                                    Case 3
                                        If Not IsNumeric(ar1(1)) Then Exit Select
                                        Parts(n) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.Exif, ar1(2), CInt(ar1(1)), True)
                                        If Parts(n) Is Nothing Then Parts(n) = VariableNames.defaultBlank
                                        Continue For
                                    Case 4
                                        If Not IsNumeric(ar1(1)) Then Exit Select
                                        Parts(n) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.Exif, ar1(2), CInt(ar1(1)), True)
                                        If Parts(n) Is Nothing Then
                                            Parts(n) = VariableNames.defaultBlank
                                            Continue For
                                        End If
                                        Select Case ar1(3).ToLower()
                                            Case VariableNames.trunc
                                                Parts(n) = Parts(n).Trim()
                                            Case VariableNames.truncComma
                                                Parts(n) = Parts(n).Split(ControlChars.NullChar)(0)
                                            Case VariableNames.truncSpace
                                                Parts(n) = Parts(n).TrimEnd(" "c)
                                            Case VariableNames.truncLeadingSpace
                                                Parts(n) = Parts(n).TrimStart(" "c)
                                        End Select
                                        Continue For
                                    Case 5
                                        If Not IsNumeric(ar1(1)) Then Exit Select
                                        Parts(n) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.Exif, ar1(2), CInt(ar1(1)), True)
                                        If Parts(n) Is Nothing Then
                                            If ar1(4) = "+" Then
                                                Parts(n) = VariableNames.NoTagValue
                                            Else
                                                Parts(n) = ar1(4)
                                            End If
                                            Continue For
                                        End If
                                        Select Case ar1(3).ToLower()
                                            Case VariableNames.trunc
                                                Parts(n) = Parts(n).Trim()
                                            Case VariableNames.truncComma
                                                Parts(n) = Parts(n).Split(ControlChars.NullChar)(0)
                                            Case VariableNames.truncSpace
                                                Parts(n) = Parts(n).TrimEnd(" "c)
                                            Case VariableNames.truncLeadingSpace
                                                Parts(n) = Parts(n).TrimStart(" "c)
                                        End Select
                                        Continue For
                                End Select
                            ' The interop group handles four and five segments in one branch and
                            ' checks the length to decide whether a fallback exists.
                            Case VariableNames.interop
                                Select Case ar1.Length
                                    Case 2
                                        Parts(n) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.IOP, ar1(1), 0, True)
                                        If Parts(n) Is Nothing Then Parts(n) = VariableNames.defaultBlank
                                        Continue For
                                    Case 3
                                        If Not IsNumeric(ar1(1)) Then Exit Select
                                        Parts(n) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.IOP, ar1(2), CInt(ar1(1)), True)
                                        If Parts(n) Is Nothing Then Parts(n) = VariableNames.defaultBlank
                                        Continue For
                                    Case 4, 5
                                        If Not IsNumeric(ar1(1)) Then Exit Select
                                        Parts(n) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.IOP, ar1(2), CInt(ar1(1)), True)
                                        If Parts(n) Is Nothing Then
                                            If ar1.Length = 5 Then
                                                If ar1(4) = "+" Then
                                                    Parts(n) = VariableNames.NoTagValue
                                                Else
                                                    Parts(n) = ar1(4)
                                                End If
                                            Else
                                                Parts(n) = VariableNames.defaultBlank
                                            End If
                                            Continue For
                                        End If
                                        Select Case ar1(3).ToLower()
                                            Case VariableNames.trunc
                                                Parts(n) = Parts(n).Trim()
                                            Case VariableNames.truncComma
                                                Parts(n) = Parts(n).Split(ControlChars.NullChar)(0)
                                            Case VariableNames.truncSpace
                                                Parts(n) = Parts(n).TrimEnd(" "c)
                                            Case VariableNames.truncLeadingSpace
                                                Parts(n) = Parts(n).TrimStart(" "c)
                                        End Select
                                        Continue For
                                End Select
                            ' GPS follows the interop rules, resolved against the GPS definition
                            ' list.
                            Case VariableNames.gps
                                Select Case ar1.Length
                                    Case 2
                                        Parts(n) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.GPS, ar1(1), 0, True)
                                        If Parts(n) Is Nothing Then Parts(n) = VariableNames.defaultBlank
                                        Continue For
                                    Case 3
                                        If Not IsNumeric(ar1(1)) Then Exit Select
                                        Parts(n) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.GPS, ar1(2), CInt(ar1(1)), True)
                                        If Parts(n) Is Nothing Then Parts(n) = VariableNames.defaultBlank
                                        Continue For
                                    Case 4, 5
                                        If Not IsNumeric(ar1(1)) Then Exit Select
                                        Parts(n) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.GPS, ar1(2), CInt(ar1(1)), True)
                                        If Parts(n) Is Nothing Then
                                            If ar1.Length = 5 Then
                                                If ar1(4) = "+" Then
                                                    Parts(n) = VariableNames.NoTagValue
                                                Else
                                                    Parts(n) = ar1(4)
                                                End If
                                            Else
                                                Parts(n) = VariableNames.defaultBlank
                                            End If
                                            Continue For
                                        End If
                                        Select Case ar1(3).ToLower()
                                            Case VariableNames.trunc
                                                Parts(n) = Parts(n).Trim()
                                            Case VariableNames.truncComma
                                                Parts(n) = Parts(n).Split(ControlChars.NullChar)(0)
                                            Case VariableNames.truncSpace
                                                Parts(n) = Parts(n).TrimEnd(" "c)
                                            Case VariableNames.truncLeadingSpace
                                                Parts(n) = Parts(n).TrimStart(" "c)
                                        End Select
                                        Continue For
                                End Select
                            Case VariableNames.iptc
                                ' IPTC needs IptcData, and through the outer condition also Exif
                                ' data; the second segment names the dataset. No matching tags, or
                                ' a Nothing value type, fall through to unknown handling.
                                If IptcData Is Nothing Then Exit Select
                                Dim iptcTags As IPTCTag() = IptcData.Tag(ar1(1))
                                If iptcTags.GetUpperBound(0) = -1 Then Exit Select
                                Dim iptcValues(iptcTags.GetUpperBound(0)) As String
                                ' The type of the first tag decides how every repeated tag is
                                ' converted.
                                Dim iptcType As IPTCValueType = iptcTags(0).ValueType()
                                If iptcType = IPTCValueType.[Nothing] Then Exit Select
                                Select Case iptcType
                                    Case IPTCValueType.String
                                        For idx As Integer = 0 To iptcTags.GetUpperBound(0)
                                            iptcValues(idx) = CStr(iptcTags(idx).Value)
                                        Next
                                    Case IPTCValueType.Binary
                                        For idx As Integer = 0 To iptcTags.GetUpperBound(0)
                                            ' Binary values are read as NUL-terminated text
                                            ' through getASCIIZ(0, 0).
                                            iptcValues(idx) = CType(iptcTags(idx).Value, Binary).getASCIIZ(0, 0)
                                        Next
                                    Case IPTCValueType.Date
                                        For idx As Integer = 0 To iptcTags.GetUpperBound(0)
                                            iptcValues(idx) = CStr(iptcTags(idx).Value)
                                        Next
                                    Case IPTCValueType.Integer
                                        For idx As Integer = 0 To iptcTags.GetUpperBound(0)
                                            iptcValues(idx) = CStr(iptcTags(idx).Value)
                                        Next
                                    Case IPTCValueType.Byte
                                        For idx As Integer = 0 To iptcTags.GetUpperBound(0)
                                            iptcValues(idx) = CStr(iptcTags(idx).Value)
                                        Next
                                    Case IPTCValueType.UShort
                                        For idx As Integer = 0 To iptcTags.GetUpperBound(0)
                                            iptcValues(idx) = CStr(iptcTags(idx).Value)
                                        Next
                                    Case IPTCValueType.UTCDateTime
                                        For idx As Integer = 0 To iptcTags.GetUpperBound(0)
                                            iptcValues(idx) = CType(iptcTags(idx).Value, UTCDateTime).ToString()
                                        Next
                                End Select
                                ' Repeated datasets are joined with no separator, so the values
                                ' "a" and "b" give "ab". A type not listed leaves every entry
                                ' Nothing, which String.Join treats as empty, giving "".
                                Parts(n) = String.Join("", iptcValues)
                                Continue For
                        End Select
                    End If
                    'Unknown tag variable: keep it as it was written
                    If n = Parts.GetUpperBound(0) Then
                        ' Unknown variables are written back wrapped in "$" rather than "%":
                        ' "a%x%b" becomes "a$x$b". A trailing unmatched "a%x" becomes "a$x",
                        ' because it had no closing percent sign.
                        Parts(n) = "$" & Parts(n)
                    Else
                        Parts(n) = "$" & Parts(n) & "$"
                    End If
            End Select
        Next

        'Dispose unused objects
        y1 = Nothing
        exifsubTiff = Nothing
        ' Joining with no separator drops every percent sign consumed by the split, leaving only
        ' literal text and substituted values.
        Return String.Join("", Parts)
    End Function

#End Region

End Class
