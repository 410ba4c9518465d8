' Matches images to camera definitions and fills placeholder templates with metadata read from
' those images. A CameraDefinition holds a make, an optional model and a list of Key pairs.
' TestImage compares make and model against page 0 of a Picture.Tiff, then runs each Key's Name
' through ReplaceTagVars and accepts the image when any result equals that Key's Value.
' ReplaceTagVars splits text on percent signs and replaces each enclosed name with an Exif, IPTC,
' file-name or application value, or with ErrorString or a dollar-wrapped name. TestImage and
' TranslateExif2String call MakeSet on the shared ExifTranslateTags before querying it, and
' ExifDateTimeToDate turns Exif date strings into DateTime values for the date placeholders.
Namespace RenraRia.Camera
''' <summary>
''' A single camera definition. Make must match exactly, Model is checked only when it is non-empty,
''' and the Key list adds template tests that need an ExifTranslate instance before they are
''' evaluated.
''' </summary>
Public Class CameraDefinition
    ''' <summary>
    ''' Holds the ParamArray passed to the constructor as the same array object. It is empty when no
    ''' keys were given.
    ''' </summary>
    Protected _List() As Key
    Protected _Name, _Model, _Make As String
    ''' <summary>
    ''' Optional translator. It is used by TestImage, by TranslateExif2String and by every
    ''' dotted-path placeholder in ReplaceTagVars, and while it is Nothing none of them run.
    ''' </summary>
    Protected _ExifTranslate As ExifTranslateTags = Nothing

    ''' <summary>
    ''' Values may be omitted. The ParamArray then yields an empty array, and TestImage decides on
    ''' make and model alone.
    ''' </summary>
    Public Sub New(ByVal Name As String, ByVal Make As String, ByVal Model As String, ByVal ParamArray Values() As Key)
        _Name = Name
        _Make = Make
        _Model = Model
        _List = Values
    End Sub

    ''' <summary>
    ''' Settable after construction. When it is Nothing, TestImage skips the Key tests and returns
    ''' True once make and model match.
    ''' </summary>
    Public Property ExifTranslate() As ExifTranslateTags
        Get
            Return _ExifTranslate
        End Get
        Set(ByVal value As ExifTranslateTags)
            _ExifTranslate = value
        End Set
    End Property
    ''' <summary>
    ''' The camera definition name.
    ''' </summary>
    Public ReadOnly Property Name() As String
        Get
            Return _Name
        End Get
    End Property
    ''' <summary>
    ''' The make of the camera.
    ''' </summary>
    Public ReadOnly Property Make() As String
        Get
            Return _Make
        End Get
    End Property
    ''' <summary>
    ''' The camera model.
    ''' </summary>
    Public ReadOnly Property Model() As String
        Get
            Return _Model
        End Get
    End Property
    ''' <summary>
    ''' An array of <see cref="Key"/>s.
    ''' </summary>
    Public ReadOnly Property Keys() As Key()
        Get
            Return _List
        End Get
    End Property
    ''' <summary>
    ''' Test if the given <paramref name="Image"/> is associated with this camera definition.
    ''' </summary>
    ''' <param name="Image">The <see cref="Picture.Tiff"/> to test.</param>
    ''' <returns>Returns **True** if the image is associated with this camera definition.</returns>
    Public Function TestImage(ByVal Image As Picture.Tiff) As Boolean
        ' A missing image is simply no match, so the method does not throw for it.
        If Image Is Nothing Then Return False
        ' Only the first page's tags are inspected. A multi-page Tiff is judged by page 0 alone.
        With Image.Page(0)
            Try
                ' The comparison is ordinal and case-sensitive, after every NUL is removed from
                ' the stored Make. If the tag is absent or _Make is Nothing, the exception lands
                ' in the Catch below and the result is False.
                If _Make.Equals(CStr(.Tag(Picture.ExifTag.Make).Value).Replace(vbNullChar, "")) Then
                    ' An empty or Nothing model acts as a wildcard, so one definition can cover
                    ' every model of a make.
                    If Not String.IsNullOrEmpty(_Model) Then
                        If Not _Model.Equals(CStr(.Tag(Picture.ExifTag.Model).Value).Replace(vbNullChar, "")) Then
                            Return False
                        End If
                    End If
                Else
                    Return False
                End If
                ' Make and model matched and there is nothing else to test, so the image belongs
                ' to this definition.
                If _List Is Nothing OrElse _List.Length <= 0 Then Return True
                ' The Key templates are not evaluated without a translator. A definition with keys
                ' but no ExifTranslate accepts any image whose make and model match.
                If _ExifTranslate Is Nothing Then
                    Return True
                Else
                    ' MakeSet gets the image before ReplaceTagVars runs. The dotted-path lookups
                    ' inside ReplaceTagVars query _ExifTranslate without calling MakeSet
                    ' themselves.
                    _ExifTranslate.MakeSet(Image)
                End If

                ' The first key whose expanded Name equals its Value wins. Order matters only for
                ' speed, because the result is the same boolean either way.
                For I As Integer = 0 To _List.GetUpperBound(0)
                    With _List(I)
                        ' The template gets only the image: no IPTC data and no file name.
                        ' Placeholders that need those come back as ErrorString or dollar-wrapped
                        ' names, and such a key can match only if its Value was written that way.
                        ' Equals is ordinal and case-sensitive, and a Nothing Value throws, which
                        ' leads to False.
                        If .Value.Equals(ReplaceTagVars(.Name, Image, Nothing, "")) Then Return True
                    End With
                Next
                Return False
            Catch
                Return False
            End Try
        End With
    End Function

    ' Ersatz einer Variablen, deren Wert im Bild fehlt oder nicht lesbar ist
    Private Const ErrorString As String = "?"

    ' Übersetzter Text eines Exif-Eintrags über die Exif-Definitionen; Nothing ohne Übersetzung
    Private Function TranslateExif2String(ByVal Image As Picture.Tiff, ByVal Node As String, ByVal Page As Integer) As String
        ' Returns Nothing rather than ErrorString. The caller substitutes ErrorString itself.
        If _ExifTranslate Is Nothing OrElse Image Is Nothing Then Return Nothing
        ' Binds the image before the lookup, in the same order TestImage uses.
        _ExifTranslate.MakeSet(Image)
        ' A negative page is clamped to 0. A page of -1 therefore reads the first page.
        Return _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.Exif, Node, Math.Max(Page, 0), True)
    End Function

    ''' <summary>
    ''' Expands placeholders written as %name% in Text. Even indices of the split are literal text
    ''' and odd indices are names. Each recognised name is replaced by its value, failures become
    ''' ErrorString, and unknown names are wrapped in dollar signs. Image supplies Exif data,
    ''' IptcInfo supplies IPTC data, and sCurrentPage supplies the file name used by the file-name
    ''' placeholders. Each source may be absent.
    ''' </summary>
    Public Function ReplaceTagVars(ByVal Text As String, Optional ByVal Image As Picture.Tiff = Nothing, Optional ByVal IptcInfo As IPTC = Nothing, _
       Optional ByVal sCurrentPage As String = "") As String
        ' bExif gates every branch that reads Image. Without an image those branches leave the
        ' name in place without its percent signs.
        Dim bExif, bIPTC As Boolean
        If Image IsNot Nothing Then bExif = True
        If IptcInfo IsNot Nothing Then bIPTC = True

        ' A Nothing template yields an empty string instead of throwing.
        If Text Is Nothing Then Return ""
        ' "a%b%c%d" splits into a, b, c, d. Index 1 (b) is a paired name, and index 3 (d) is the
        ' unpaired tail after the last percent sign.
        Dim tmp() As String = Text.Split("%"c)
        ' No percent sign gives a single element, so the text is returned unchanged without
        ' touching the image.
        If tmp.Length < 2 Then Return Text
        ' pEx is the Exif sub-directory. It is resolved once here so that the date, owner, serial,
        ' lens and focal-length branches can share it.
        Dim pEx As Picture.IFD = Nothing
        Dim pTag As Picture.IFDTag = Nothing
        If bExif Then
            Dim pPage As Picture.IFD = Image.Page(0)
            ' Images without an EXIFIFDPointer tag leave pEx as Nothing. Branches that need it
            ' then emit their name bare.
            If pPage.TagExists(Picture.ExifTag.EXIFIFDPointer) Then
                pEx = CType(pPage.Tag(Picture.ExifTag.EXIFIFDPointer).Value, Picture.IFD)
            End If
            pPage = Nothing
        End If

        ' Step 2 visits only the odd indices, the names between percent signs. Even indices are
        ' literal text and are never changed.
        For I As Integer = 1 To tmp.GetUpperBound(0) Step 2
            ' Names are matched case-insensitively. Select Case takes the first matching Case, so
            ' the order of the branches decides which one handles a name.
            Select Case tmp(I).ToLower
                Case ""
                    ' Skipping with Continue For also skips the dollar wrapping at the end of the
                    ' loop. The name is then output as plain text.
                    If bExif = False Then Continue For
                    ' Reads Software from page 0 (IFD0). Conversion errors are caught and become
                    ' ErrorString.
                    pTag = Image.Page(0).Tag(Picture.ExifTag.Software)
                    If pTag IsNot Nothing Then
                        Try
                            tmp(I) = CStr(pTag.Value).ASCIIZ
                        Catch
                            tmp(I) = ErrorString
                        End Try
                    Else
                        tmp(I) = ErrorString
                    End If
                    Continue For
                Case ""
                    If bExif = False Then Continue For
                    ' Unlike the Software branch, this has no Try. A failed conversion propagates
                    ' to the caller, and TestImage turns that into False.
                    pTag = Image.Page(0).Tag(Picture.ExifTag.Artist)
                    If pTag IsNot Nothing Then
                        tmp(I) = CStr(pTag.Value).ASCIIZ
                    Else
                        tmp(I) = ErrorString
                    End If
                    Continue For
                Case ""
                    If bExif = False Then Continue For
                    ' DateTimeOriginal and the owner, serial, lens and focal tags are read from
                    ' the Exif sub-directory. Without pEx the name is left bare.
                    If pEx Is Nothing Then Continue For
                    pTag = pEx.Tag(Picture.ExifTag.DateTimeOriginal)
                    If pTag IsNot Nothing Then
                        ' An unparsable date reaches FormatDateTime as the default DateTime,
                        ' because ExifDateTimeToDate returns Nothing instead of throwing.
                        ' GeneralDate uses the current culture.
                        tmp(I) = FormatDateTime(ExifDateTimeToDate(CStr(pTag.Value)), DateFormat.GeneralDate)
                    Else
                        tmp(I) = ErrorString
                    End If
                    Continue For
                Case "`"
                    If bExif = False Then Continue For
                    If pEx Is Nothing Then Continue For
                    pTag = pEx.Tag(Picture.ExifTag.DateTimeOriginal)
                    If pTag IsNot Nothing Then
                        ' Same source as the general-date branch, but only the date part is
                        ' formatted in the culture's short date form.
                        tmp(I) = FormatDateTime(ExifDateTimeToDate(CStr(pTag.Value)), DateFormat.ShortDate)
                    Else
                        tmp(I) = ErrorString
                    End If
                    Continue For
                Case "p"
                    If bExif = False Then Continue For
                    If pEx Is Nothing Then Continue For
                    pTag = pEx.Tag(Picture.ExifTag.DateTimeOriginal)
                    If pTag IsNot Nothing Then
                        ' Same source, with only the time part in the culture's short time form.
                        tmp(I) = FormatDateTime(ExifDateTimeToDate(CStr(pTag.Value)), DateFormat.ShortTime)
                    Else
                        tmp(I) = ErrorString
                    End If
                    Continue For
                Case ""
                    If bExif = False Then Continue For
                    pTag = Image.Page(0).Tag(Picture.ExifTag.Copyright)
                    If pTag IsNot Nothing Then
                        tmp(I) = Split(CStr(pTag.Value), vbNullChar)(0)
                    Else
                        tmp(I) = ErrorString
                    End If
                    Continue For
                Case ""
                    If bExif = False Then Continue For
                    pTag = Image.Page(0).Tag(Picture.ExifTag.Copyright)
                    If pTag IsNot Nothing Then
                        ' InStr is 1-based, so pos is 0 only when there is no NUL. Split then has
                        ' no second element, and indexing (1) would fail.
                        Dim pos As Integer = InStr(CStr(pTag.Value), vbNullChar)
                        If pos > 0 Then
                            ' Takes only the text between the first and second NUL. Any later
                            ' parts are dropped.
                            tmp(I) = Split(CStr(pTag.Value), vbNullChar)(1)
                        Else
                            ' With no editor part, the name is wrapped in dollar signs and the
                            ' loop continues. The result looks exactly like an unknown
                            ' placeholder.
                            tmp(I) = "$" & tmp(I) & "$"
                        End If
                    Else
                        tmp(I) = ErrorString
                    End If
                    Continue For
                Case ""
                    If bExif = False Then Continue For
                    pTag = Image.Page(0).Tag(Picture.ExifTag.ImageDescription)
                    If pTag IsNot Nothing Then
                        tmp(I) = CStr(pTag.Value).ASCIIZ
                    Else
                        tmp(I) = ErrorString
                    End If
                    Continue For
                Case ""
                    If bExif = False Then Continue For
                    If pEx Is Nothing Then Continue For
                    pTag = pEx.Tag(Picture.ExifTag.CameraOwnerName)
                    If pTag IsNot Nothing Then
                        ' Owner, serial, lens and similar ASCII tags are converted via ASCIIZ and
                        ' trimmed, so padding spaces never reach the output.
                        tmp(I) = CStr(pTag.Value).ASCIIZ.Trim
                    Else
                        tmp(I) = ErrorString
                    End If
                    Continue For
                Case ""
                    If bExif = False Then Continue For
                    If pEx Is Nothing Then Continue For
                    pTag = pEx.Tag(Picture.ExifTag.BodySerialNumber)
                    If pTag IsNot Nothing Then
                        tmp(I) = CStr(pTag.Value).ASCIIZ.Trim
                    Else
                        tmp(I) = ErrorString
                    End If
                    Continue For
                Case ""
                    ' Works even without an image, because TranslateExif2String returns Nothing in
                    ' that case. CStr keeps Nothing, and the next line maps it to ErrorString.
                    tmp(I) = CStr(TranslateExif2String(Image, "", -1))
                    If tmp(I) Is Nothing Then tmp(I) = ErrorString
                    Continue For
                Case ""                 ' Lens Make
                    If bExif = False Then Continue For
                    If pEx Is Nothing Then Continue For
                    pTag = pEx.Tag(Picture.ExifTag.LensMake)
                    If pTag IsNot Nothing Then
                        tmp(I) = CStr(pTag.Value).ASCIIZ.Trim
                    Else
                        tmp(I) = ErrorString
                    End If
                    Continue For
                Case ""                 ' Lens Model
                    If bExif = False Then Continue For
                    If pEx Is Nothing Then Continue For
                    pTag = pEx.Tag(Picture.ExifTag.LensModel)
                    If pTag IsNot Nothing Then
                        tmp(I) = CStr(pTag.Value).ASCIIZ.Trim
                    Else
                        tmp(I) = ErrorString
                    End If
                    Continue For
                Case ""
                    If bExif = False Then Continue For
                    If pEx Is Nothing Then Continue For
                    pTag = pEx.Tag(Picture.ExifTag.LensSerialNumber)
                    If pTag IsNot Nothing Then
                        tmp(I) = CStr(pTag.Value).ASCIIZ.Trim
                    Else
                        tmp(I) = ErrorString
                    End If
                    Continue For
                ' Prefers the camera-recorded 35 mm equivalent. Otherwise it computes one from
                ' FocalLength and a crop factor looked up per camera.
                Case ""
                    If bExif = False Then Continue For
                    If pEx Is Nothing Then Continue For
                    pTag = pEx.Tag(Picture.ExifTag.FocalLengthIn35mmFilm)
                    If pTag IsNot Nothing Then
                        ' The stored value is used as text, without a numeric check.
                        tmp(I) = CStr(pTag.Value).ASCIIZ.Trim
                    Else
                        pTag = pEx.Tag(Picture.ExifTag.FocalLength)
                        If pTag IsNot Nothing Then
                            Dim dFocal As Double = CType(pTag.Value, Types.Bruch).ToDouble()
                            Dim sCam As String = ""
                            Dim sLens As String = ""
                            Dim pPage As Picture.IFD = Image.Page(0)
                            pTag = pPage.Tag(Picture.ExifTag.Make)
                            If pTag IsNot Nothing Then
                                ' The key is Make up to its first NUL, with form feed and vertical
                                ' tab replaced by "!". For example, a make "ABC" padded with NULs
                                ' and a model "M1" give "ABC/M1".
                                sCam = CStr(pTag.Value).Replace(vbFormFeed, "!").Replace(vbVerticalTab, "!").Split(vbNullChar)(0)
                            End If
                            pTag = pPage.Tag(Picture.ExifTag.Model)
                            If pTag IsNot Nothing Then
                                ' The slash separator is added only when Model exists. With no
                                ' Make but a Model the key starts with "/", and with only a Make
                                ' it has no slash.
                                sCam &= "/" & CStr(pTag.Value).Replace(vbFormFeed, "!").Replace(vbVerticalTab, "!").Split(vbNullChar)(0)
                            End If
                            pPage = Nothing
                            ' Neither tag was readable, so no lookup key can be built.
                            If String.IsNullOrEmpty(sCam) Then
                                tmp(I) = ErrorString
                            Else
                                Dim cam As INI.Section = LensDataSettings.LensData()
                                ' Looks up the trimmed make/model key in the LensData section. An
                                ' empty result means this camera has no crop-factor entry.
                                sLens = cam.KeyExt(sCam.Trim, "")
                                If String.IsNullOrEmpty(sLens) Then
                                    ' A known camera without a factor yields an empty string, not
                                    ' ErrorString. The placeholder disappears from the output.
                                    tmp(I) = ""
                                Else
                                    ' Val reads the leading number with a period as the decimal
                                    ' separator, regardless of culture. Math.Round rounds half to
                                    ' even, so factor 1.5 with a focal length of 35 gives 52.5,
                                    ' which becomes "52".
                                    tmp(I) = Math.Round(Val(sLens) * dFocal, 0).ToString
                                End If
                                cam = Nothing
                            End If
                        Else
                            tmp(I) = ErrorString
                        End If
                    End If
                    Continue For
                Case ""
                    If bExif = False Then Continue For
                    If pEx Is Nothing Then Continue For
                    pTag = pEx.Tag(Picture.ExifTag.DateTimeOriginal)
                    If pTag IsNot Nothing Then
                        ' These parts are cut from the raw "YYYY:MM:DD HH:MM:SS" string without
                        ' parsing it. Left 4 is the four-digit year, and malformed values pass
                        ' through unchecked.
                        tmp(I) = Left(CStr(pTag.Value), 4)
                    Else
                        tmp(I) = ErrorString
                    End If
                    Continue For
                Case ""
                    If bExif = False Then Continue For
                    If pEx Is Nothing Then Continue For
                    pTag = pEx.Tag(Picture.ExifTag.DateTimeOriginal)
                    If pTag IsNot Nothing Then
                        ' Mid is 1-based. Characters 3–4 are the last two digits of the year.
                        tmp(I) = Mid(CStr(pTag.Value), 3, 2)
                    Else
                        tmp(I) = ErrorString
                    End If
                    Continue For
                Case ""
                    If bExif = False Then Continue For
                    If pEx Is Nothing Then Continue For
                    pTag = pEx.Tag(Picture.ExifTag.DateTimeOriginal)
                    If pTag IsNot Nothing Then
                        ' Characters 6–7 of the raw string are the month.
                        tmp(I) = Mid(CStr(pTag.Value), 6, 2)
                    Else
                        tmp(I) = ErrorString
                    End If
                    Continue For
                Case ""
                    If bExif = False Then Continue For
                    If pEx Is Nothing Then Continue For
                    pTag = pEx.Tag(Picture.ExifTag.DateTimeOriginal)
                    If pTag IsNot Nothing Then
                        ' Characters 9–10 are the day of the month.
                        tmp(I) = Mid(CStr(pTag.Value), 9, 2)
                    Else
                        tmp(I) = ErrorString
                    End If
                    Continue For
                Case ""
                    If bExif = False Then Continue For
                    If pEx Is Nothing Then Continue For
                    pTag = pEx.Tag(Picture.ExifTag.DateTimeOriginal)
                    If pTag IsNot Nothing Then
                        Try
                            ' Format with an explicit pattern gives a culture-independent
                            ' ISO-style day. An unparsable date becomes the default DateTime, not
                            ' ErrorString.
                            tmp(I) = Format(ExifDateTimeToDate(CStr(pTag.Value)), "yyyy-MM-dd")
                        Catch
                            tmp(I) = ErrorString
                        End Try
                    Else
                        tmp(I) = ErrorString
                    End If
                    Continue For
                Case ""
                    If bExif = False Then Continue For
                    If pEx Is Nothing Then Continue For
                    pTag = pEx.Tag(Picture.ExifTag.DateTimeOriginal)
                    If pTag IsNot Nothing Then
                        Try
                            ' Year and month only, in the same fixed pattern.
                            tmp(I) = Format(ExifDateTimeToDate(CStr(pTag.Value)), "yyyy-MM")
                        Catch
                            tmp(I) = ErrorString
                        End Try
                    Else
                        tmp(I) = ErrorString
                    End If
                    Continue For
                Case ""
                    If bExif = False Then Continue For
                    If pEx Is Nothing Then Continue For
                    pTag = pEx.Tag(Picture.ExifTag.DateTimeOriginal)
                    If pTag IsNot Nothing Then
                        Try
                            ' Week number with Sunday as the first day and week 1 being the week
                            ' that contains January 1. It runs from 1 to 53 or 54.
                            tmp(I) = DatePart(DateInterval.WeekOfYear, ExifDateTimeToDate(CStr(pTag.Value)), Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1).ToString
                        Catch
                            tmp(I) = ErrorString
                        End Try
                    Else
                        tmp(I) = ErrorString
                    End If
                    Continue For
                Case "x"
                    If bExif = False Then Continue For
                    If pEx Is Nothing Then Continue For
                    pTag = pEx.Tag(Picture.ExifTag.DateTimeOriginal)
                    If pTag IsNot Nothing Then
                        Try
                            ' The year as a number. The week arguments do not affect the Year
                            ' interval.
                            tmp(I) = DatePart(DateInterval.Year, ExifDateTimeToDate(CStr(pTag.Value)), Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1).ToString
                        Catch
                            tmp(I) = ErrorString
                        End Try
                    Else
                        tmp(I) = ErrorString
                    End If
                    Continue For
                Case ""
                    If bExif = False Then Continue For
                    If pEx Is Nothing Then Continue For
                    pTag = pEx.Tag(Picture.ExifTag.DateTimeOriginal)
                    If pTag IsNot Nothing Then
                        Try
                            ' Quarter 1–4 from the month: January to March gives 1.
                            tmp(I) = DatePart(DateInterval.Quarter, ExifDateTimeToDate(CStr(pTag.Value)), Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1).ToString
                        Catch
                            tmp(I) = ErrorString
                        End Try
                    Else
                        tmp(I) = ErrorString
                    End If
                    Continue For
                Case "%"                 ' Current Picture Filename (Short Version)
                    ' GetFileName strips the directory, so "folder\name.jpg" becomes "name.jpg".
                    ' An empty sCurrentPage gives ErrorString.
                    If sCurrentPage.Length > 0 Then
                        tmp(I) = System.IO.Path.GetFileName(sCurrentPage)
                        Continue For
                    End If
                    tmp(I) = ErrorString
                    Continue For
                Case ""                 ' Current Picture Full Filename
                    If sCurrentPage.Length > 0 Then
                        ' The path is inserted exactly as the caller passed it.
                        tmp(I) = sCurrentPage
                        Continue For
                    End If
                    tmp(I) = ErrorString
                    Continue For
                Case ""
                    ' Application here is the Windows Forms Application class. These two values
                    ' need neither an image nor IPTC data.
                    tmp(I) = Application.ProductName
                    Continue For
                Case ""
                    tmp(I) = Application.ProductVersion
                    Continue For
                Case Else
                    ' Only names containing a slash, with both a translator and an image present,
                    ' reach the dotted-path parser. The IPTC branch inside it therefore also needs
                    ' an image.
                    If _ExifTranslate IsNot Nothing AndAlso tmp(I).Contains("/") AndAlso bExif Then
                        ' The name is split on periods. b(0) picks the metadata set, and the
                        ' remaining fields give page, node, post-processing mode and fallback
                        ' text, in a layout that depends on the set.
                        Dim b() As String = tmp(I).Split("."c)
                        Select Case b(0).ToLower
                            Case ""
                                ' The maker-notes form needs at least five fields: set, make,
                                ' model, numeric page, node. Optional sixth and seventh fields
                                ' give mode and fallback. Shorter names, or a non-numeric page,
                                ' leave this Select and are wrapped in dollar signs.
                                If b.Length < 5 Then Exit Select
                                If Not IsNumeric(b(3)) Then Exit Select
                                Dim pPage As Picture.IFD = Image.Page(0)
                                pTag = pPage.Tag(Picture.ExifTag.Make)
                                If pTag IsNot Nothing Then
                                    ' Slashes are removed from the stored Make before comparing it
                                    ' with b(1). NULs are not stripped here, unlike in TestImage,
                                    ' so b(1) must equal the stored text exactly.
                                    If pTag.Value.ToString.Replace("/", "") = b(1) Then
                                        ' The make matched but the image has no Exif
                                        ' sub-directory, so the maker-note lookup is not
                                        ' attempted.
                                        If pEx Is Nothing Then
                                            tmp(I) = ErrorString
                                        Else
                                            pTag = pPage.Tag(Picture.ExifTag.Model)
                                            If pTag IsNot Nothing Then
                                                ' An empty model field accepts any model of the
                                                ' matched make.
                                                If b(2) = "" OrElse pTag.Value.ToString.Replace("/", "") = b(2) Then
                                                    ' b(3) has already passed IsNumeric, but CInt still
                                                    ' throws for values outside the Integer range or
                                                    ' with a fraction it cannot round.
                                                    tmp(I) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.MakerNotes, b(4), CInt(b(3)), True)
                                                    ' A Nothing lookup uses the seventh field as
                                                    ' fallback text when it is present, otherwise an
                                                    ' empty string. The mode field is applied only to
                                                    ' values that were found.
                                                    If tmp(I) Is Nothing Then
                                                        If b.Length > 6 Then
                                                            If String.IsNullOrEmpty(tmp(I)) Then
                                                                Select Case b(6)
                                                                    Case ""
                                                                        tmp(I) = ErrorString

                                                                    Case Else
                                                                        tmp(I) = b(6)

                                                                End Select
                                                            End If
                                                        Else
                                                            tmp(I) = ""
                                                        End If
                                                    Else
                                                        ' The sixth field post-processes a found value.
                                                        ' Unknown modes leave the value as it was returned.
                                                        If b.Length > 5 Then
                                                            Select Case b(5).ToLower
                                                                Case "trim"                 'Trim string from both sides.
                                                                    tmp(I) = tmp(I).Trim
                                                                Case ""                     'If string contains null terminator, truncate.
                                                                    tmp(I) = tmp(I).Split(vbNullChar)(0)
                                                                Case ""                 'Trim string from right side.
                                                                    tmp(I) = tmp(I).TrimEnd(" "c)
                                                                Case ""                 'Trim string from left side.
                                                                    tmp(I) = tmp(I).TrimStart(" "c)
                                                            End Select
                                                        End If
                                                    End If
                                                Else
                                                    ' The model differs from b(2). As with a missing
                                                    ' value, the seventh field or an empty string is
                                                    ' used.
                                                    If b.Length > 6 Then
                                                        Select Case b(6)
                                                            Case ""
                                                                tmp(I) = ErrorString

                                                            Case Else
                                                                tmp(I) = b(6)

                                                        End Select
                                                    Else
                                                        tmp(I) = ""
                                                    End If
                                                End If
                                            Else
                                                tmp(I) = ErrorString
                                            End If
                                        End If
                                    Else
                                        ' The make differs. Without a seventh field the result is
                                        ' ErrorString, which sets a make mismatch apart from a
                                        ' model mismatch.
                                        If b.Length > 6 Then
                                            Select Case b(6)
                                                Case ""
                                                    tmp(I) = ErrorString

                                                Case Else
                                                    tmp(I) = b(6)

                                            End Select
                                        Else
                                            tmp(I) = ErrorString
                                        End If
                                    End If
                                End If
                                pPage = Nothing
                                ' Continue For skips the dollar wrap even when the Make tag is
                                ' missing. In that case no assignment happened and the original
                                ' name text is output.
                                Continue For
                            Case ""
                                ' The set-based forms are keyed by field count: 2 is node on page
                                ' 0; 3 is page then node; 4 adds a mode; 5 adds fallback text. For
                                ' example, a name shaped set.1.node.trim has four fields, so page
                                ' 1 is queried and the result trimmed.
                                Select Case b.Length
                                    ' A one-field name has no node, so it falls through to the
                                    ' dollar wrap.
                                    Case 1
                                    Case 2
                                        tmp(I) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.IFD, b(1), 0, True)
                                        If tmp(I) Is Nothing Then
                                            tmp(I) = ""
                                        End If
                                        Continue For

                                    Case 3
                                        ' A non-numeric page exits only this inner Select. The
                                        ' name then falls through to the dollar wrap at the end of
                                        ' the loop.
                                        If Not IsNumeric(b(1)) Then Exit Select
                                        tmp(I) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.IFD, b(2), CInt(b(1)), True)
                                        If tmp(I) Is Nothing Then
                                            tmp(I) = ""
                                        End If
                                        Continue For

                                    Case 4
                                        If Not IsNumeric(b(1)) Then Exit Select
                                        tmp(I) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.IFD, b(2), CInt(b(1)), True)
                                        If tmp(I) Is Nothing Then
                                            tmp(I) = ""
                                            Continue For
                                        End If
                                        Select Case CStr(b(3)).ToLower
                                            Case "trim"
                                                tmp(I) = tmp(I).Trim
                                                Continue For
                                            Case ""
                                                tmp(I) = tmp(I).Split(vbNullChar)(0)
                                                Continue For
                                            Case ""
                                                tmp(I) = tmp(I).TrimEnd(" "c)
                                                Continue For
                                            Case ""
                                                tmp(I) = tmp(I).TrimStart(" "c)
                                                Continue For
                                        End Select
                                        ' A mode that matches none of the cases leaves the found
                                        ' value untouched.
                                        Continue For

                                    Case 5
                                        If Not IsNumeric(b(1)) Then Exit Select
                                        tmp(I) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.IFD, b(2), CInt(b(1)), True)
                                        If tmp(I) Is Nothing Then
                                            ' With five fields, b(4) is the fallback for a missing
                                            ' value. One reserved fallback value maps to
                                            ' ErrorString instead of being copied.
                                            Select Case b(4)
                                                Case ""
                                                    tmp(I) = ErrorString

                                                Case Else
                                                    tmp(I) = b(4)
                                            End Select
                                            Continue For
                                        End If
                                        Select Case CStr(b(3)).ToLower
                                            Case "trim"
                                                tmp(I) = tmp(I).Trim
                                                Continue For
                                            Case ""
                                                tmp(I) = tmp(I).Split(vbNullChar)(0)
                                                Continue For
                                            Case ""
                                                tmp(I) = tmp(I).TrimEnd(" "c)
                                                Continue For
                                            Case ""
                                                tmp(I) = tmp(I).TrimStart(" "c)
                                                Continue For
                                        End Select
                                        Continue For
                                End Select
                            Case ""
                                Select Case b.Length
                                    Case 1
                                    Case 2
                                        ' Same field layout as the IFD set, but resolved against
                                        ' the Exif definitions.
                                        tmp(I) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.Exif, b(1), 0, True)
                                        If tmp(I) Is Nothing Then
                                            tmp(I) = ""
                                        End If
                                        Continue For

                                    Case 3
                                        If Not IsNumeric(b(1)) Then Exit Select
                                        tmp(I) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.Exif, b(2), CInt(b(1)), True)
                                        If tmp(I) Is Nothing Then
                                            tmp(I) = ""
                                        End If
                                        Continue For

                                    Case 4
                                        If Not IsNumeric(b(1)) Then Exit Select
                                        tmp(I) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.Exif, b(2), CInt(b(1)), True)
                                        If tmp(I) Is Nothing Then
                                            tmp(I) = ""
                                            Continue For
                                        End If
                                        ' Here the mode cases fall through to the Continue For
                                        ' below, which has the same effect as continuing inside
                                        ' each case.
                                        Select Case CStr(b(3)).ToLower
                                            Case "trim"
                                                tmp(I) = tmp(I).Trim
                                            Case ""
                                                tmp(I) = tmp(I).Split(vbNullChar)(0)
                                            Case ""
                                                tmp(I) = tmp(I).TrimEnd(" "c)
                                            Case ""
                                                tmp(I) = tmp(I).TrimStart(" "c)
                                        End Select
                                        Continue For

                                    Case 5
                                        If Not IsNumeric(b(1)) Then Exit Select
                                        tmp(I) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.Exif, b(2), CInt(b(1)), True)
                                        If tmp(I) Is Nothing Then
                                            Select Case b(4)
                                                Case ""
                                                    tmp(I) = ErrorString

                                                Case Else
                                                    tmp(I) = b(4)
                                            End Select
                                            Continue For
                                        End If
                                        Select Case CStr(b(3)).ToLower
                                            Case "trim"
                                                tmp(I) = tmp(I).Trim
                                                Continue For
                                            Case ""
                                                tmp(I) = tmp(I).Split(vbNullChar)(0)
                                                Continue For
                                            Case ""
                                                tmp(I) = tmp(I).TrimEnd(" "c)
                                                Continue For
                                            Case ""
                                                tmp(I) = tmp(I).TrimStart(" "c)
                                                Continue For
                                        End Select
                                        Continue For
                                End Select
                            Case ""
                                Select Case b.Length
                                    Case 1
                                    Case 2
                                        ' Same layout against the interoperability definitions.
                                        ' Four and five fields share one branch.
                                        tmp(I) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.IOP, b(1), 0, True)
                                        If tmp(I) Is Nothing Then
                                            tmp(I) = ""
                                        End If
                                        Continue For

                                    Case 3
                                        If Not IsNumeric(b(1)) Then Exit Select
                                        tmp(I) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.IOP, b(2), CInt(b(1)), True)
                                        If tmp(I) Is Nothing Then
                                            tmp(I) = ""
                                        End If
                                        Continue For

                                    Case 4, 5
                                        If Not IsNumeric(b(1)) Then Exit Select
                                        tmp(I) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.IOP, b(2), CInt(b(1)), True)
                                        If tmp(I) Is Nothing Then
                                            ' Only the five-field form carries a fallback. With
                                            ' four fields a missing value becomes an empty string.
                                            If b.Length = 5 Then
                                                Select Case b(4)
                                                    Case ""
                                                        tmp(I) = ErrorString

                                                    Case Else
                                                        tmp(I) = b(4)
                                                End Select
                                            Else
                                                tmp(I) = ""
                                            End If
                                            Continue For
                                        End If
                                        Select Case CStr(b(3)).ToLower
                                            Case "trim"
                                                tmp(I) = tmp(I).Trim
                                                Continue For
                                            Case ""
                                                tmp(I) = tmp(I).Split(vbNullChar)(0)
                                                Continue For
                                            Case ""
                                                tmp(I) = tmp(I).TrimEnd(" "c)
                                                Continue For
                                            Case ""
                                                tmp(I) = tmp(I).TrimStart(" "c)
                                                Continue For
                                        End Select
                                        Continue For
                                End Select
                            Case ""
                                Select Case b.Length
                                    Case 1
                                    Case 2
                                        ' Same layout against the GPS definitions, with the same
                                        ' four/five-field sharing as the IOP set.
                                        tmp(I) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.GPS, b(1), 0, True)
                                        If tmp(I) Is Nothing Then
                                            tmp(I) = ""
                                        End If
                                        Continue For

                                    Case 3
                                        If Not IsNumeric(b(1)) Then Exit Select
                                        tmp(I) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.GPS, b(2), CInt(b(1)), True)
                                        If tmp(I) Is Nothing Then
                                            tmp(I) = ""
                                        End If
                                        Continue For

                                    Case 4, 5
                                        If Not IsNumeric(b(1)) Then Exit Select
                                        tmp(I) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.GPS, b(2), CInt(b(1)), True)
                                        If tmp(I) Is Nothing Then
                                            If b.Length = 5 Then
                                                Select Case b(4)
                                                    Case ""
                                                        tmp(I) = ErrorString

                                                    Case Else
                                                        tmp(I) = b(4)
                                                End Select
                                            Else
                                                tmp(I) = ""
                                            End If
                                            Continue For
                                        End If
                                        Select Case CStr(b(3)).ToLower
                                            Case "trim"
                                                tmp(I) = tmp(I).Trim
                                                Continue For
                                            Case ""
                                                tmp(I) = tmp(I).Split(vbNullChar)(0)
                                                Continue For
                                            Case ""
                                                tmp(I) = tmp(I).TrimEnd(" "c)
                                                Continue For
                                            Case ""
                                                tmp(I) = tmp(I).TrimStart(" "c)
                                                Continue For
                                        End Select
                                        Continue For
                                End Select
                            Case ""
                                ' IPTC names need IptcInfo. Without it the name falls through to
                                ' the dollar wrap, which always happens when TestImage calls this
                                ' method.
                                If IptcInfo Is Nothing Then Exit Select
                                ' b(1) selects the IPTC entry. A repeatable entry returns several
                                ' tags, and all of them are joined below.
                                Dim Tags() As IPTCTag = IptcInfo.Tag(b(1))
                                ' An upper bound of -1 means no tags for that key. The name is
                                ' then dollar-wrapped rather than made empty.
                                If Tags.GetUpperBound(0) = -1 Then Exit Select
                                Dim s(Tags.GetUpperBound(0)) As String
                                ' The first tag's ValueType decides how every tag in the array is
                                ' converted. All tags are cast as that type.
                                Select Case Tags(0).ValueType
                                    Case IPTCValueType.[String]
                                        For J As Integer = 0 To Tags.GetUpperBound(0)
                                            s(J) = CStr(Tags(J).Value)
                                        Next
                                    Case IPTCValueType.Binary
                                        For J As Integer = 0 To Tags.GetUpperBound(0)
                                            s(J) = CType(Tags(J).Value, Binary).getASCIIZ(0, 0)
                                        Next
                                    Case IPTCValueType.[Date]
                                        For J As Integer = 0 To Tags.GetUpperBound(0)
                                            s(J) = CStr(Tags(J).Value)
                                        Next
                                    Case IPTCValueType.[Integer]
                                        For J As Integer = 0 To Tags.GetUpperBound(0)
                                            s(J) = CStr(Tags(J).Value)
                                        Next
                                    Case IPTCValueType.[Byte]
                                        For J As Integer = 0 To Tags.GetUpperBound(0)
                                            s(J) = CStr(Tags(J).Value)
                                        Next
                                    Case IPTCValueType.[UShort]
                                        For J As Integer = 0 To Tags.GetUpperBound(0)
                                            s(J) = CStr(Tags(J).Value)
                                        Next
                                    Case IPTCValueType.UTCDateTime
                                        For J As Integer = 0 To Tags.GetUpperBound(0)
                                            s(J) = CType(Tags(J).Value, Types.UTCDateTime).ToString
                                        Next
                                    Case IPTCValueType.[Nothing]
                                        ' A Nothing-typed entry discards the strings, and the
                                        ' check below sends the name to the dollar wrap.
                                        s = Nothing
                                End Select
                                If s Is Nothing Then Exit Select
                                ' Values are joined with no separator, so two keywords "a" and "b"
                                ' become "ab".
                                tmp(I) = String.Join("", s)
                                Continue For
                        End Select
                    End If
            End Select
            ' Any name still here was not resolved and is wrapped in dollar signs. The unpaired
            ' tail after a final percent sign gets only a leading dollar: "A%x%B" gives "A$x$B"
            ' and "A%B" gives "A$B".
            If I <> tmp.GetUpperBound(0) Then
                tmp(I) = "$" & tmp(I) & "$"
            Else
                tmp(I) = "$" & tmp(I)
            End If
        Next
        pTag = Nothing
        pEx = Nothing

        ' Literal segments and replaced names are concatenated. Percent signs never reappear in
        ' the result.
        Return String.Join("", tmp)
    End Function

    ''' <summary>
    ''' Parses the Exif "YYYY:MM:DD HH:MM:SS" layout by fixed offsets: year at 0, month at 5, day at
    ''' 8, hour at 11, minute at 14, second at 17. The separator characters are not checked. Value
    ''' must not be Nothing, because Length is read outside the Try.
    ''' </summary>
    Public Shared Function ExifDateTimeToDate(ByVal Value As String) As DateTime
        ' Returning Nothing from a DateTime function gives the default DateTime
        ' (DateTime.MinValue). Callers format that value and do not treat it as an error.
        If Value.Length < 10 Then Return Nothing
        Try
            ' The substrings are converted to Integer implicitly. A value of at least 10
            ' characters that is shorter than 19 fails on a Substring, and non-digits fail the
            ' conversion. Both are caught below.
            Return New DateTime(Value.Substring(0, 4), Value.Substring(5, 2), Value.Substring(8, 2), Value.Substring(11, 2), Value.Substring(14, 2), Value.Substring(17, 2))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' One template test for TestImage. Name is a ReplaceTagVars template and Value is the exact
    ''' expanded text it must produce.
    ''' </summary>
    Public Class Key
        ''' <summary>
        ''' Expanded against the image alone, with no IPTC data or file name. Placeholders that need
        ''' those cannot yield a real value here.
        ''' </summary>
        Public Name As String = Nothing
        ''' <summary>
        ''' Compared ordinally and case-sensitively with the expanded Name. A Nothing value makes
        ''' TestImage return False.
        ''' </summary>
        Public Value As String = Nothing
    End Class
End Class

End Namespace
