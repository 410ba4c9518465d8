Imports RenraRia.Types
Imports RenraRia.Types.Extensions
Imports RenraRia.Picture
Imports RenraRia.Initialization
Imports RenraRia.Localization
Imports RenraRia.Algorithms

Namespace Global
Partial Public Class PictureInfo
  Inherits System.Windows.Forms.UserControl
  Implements Initable, ILocalizationResource


  ''' <summary>
  ''' Splits h at "%" so each odd-indexed part is a placeholder name and each even-indexed part is
  ''' literal text, resolves each name in place, then joins the parts again. Without a Tiff (m),
  ''' every Exif-based placeholder becomes empty text. Without an IPTC (q), so does the IPTC code.
  ''' The file name and path come only from t. With w True, the caller gets Nothing instead of a
  ''' string when no placeholder produced any text.
  ''' </summary>
  Public Function ReplaceTagVars(ByVal h As String, Optional ByVal m As RenraRia.Picture.Tiff = Nothing, Optional ByVal q As IPTC = Nothing, Optional ByVal t As String = "", Optional ByVal w As Boolean = False) As String
    Dim p() As String
    Dim g As IFDTag
    Dim isTiff As Boolean = False
    Dim isIPTC As Boolean = False

    ' The two flags record which sources were passed, and the branches below test them rather than
    ' the parameters.
    If m IsNot Nothing Then isTiff = True
    If q IsNot Nothing Then isIPTC = True
    ' A Nothing template gives an empty string, not Nothing, even when w is True.
    If h Is Nothing Then Return ""
    ' Example: "a%X%b%Y%c" gives {"a","X","b","Y","c"}, so positions 1 and 3 are resolved. With a
    ' single "%", the part after it still counts as a placeholder although it is never closed.
    p = h.Split("%"c)
    ' With no "%" there is only one part, and the template comes back unchanged even when w is
    ' True.
    If p.Length < 2 Then Return h

    Dim i As IFD = Nothing
    ' i holds the Exif sub-IFD, reached through pointer tag 34665 on page 0. It is read once so
    ' the many Exif-based placeholders below can share it. It stays Nothing when the page lacks
    ' that tag or its value is not an IFD, and each of those placeholders then yields empty text.
    If isTiff = True Then
      'Exif-IFD lezen
      With m.Page(0)
        If .TagExists(34665) = True Then
          i = TryCast(.Tag(34665).Value, IFD)
        End If
      End With
    End If

    ' Step 2 visits only the placeholder positions, so literal text at even indices is never
    ' touched. The name is lowercased before it is compared with each qi.gdo result.
    For x As Integer = 1 To p.GetUpperBound(0) Step 2
      Select Case p(x).ToLower
        Case qi.gdo("")
          'Software (0x131)
          If isTiff = True Then
            ' Software is read from page 0 of the Tiff, not from the Exif IFD. A missing tag gives
            ' empty text.
            g = m.Page(0).Tag(305)
            If g Is Nothing Then
              p(x) = ""
            Else
              p(x) = ASCIIZ(g.Value)
              ' Text that IsCharSetUTF8 flags is passed through ConvertUTF82Ansi. Most text tags
              ' below repeat this step, but the camera and lens serial numbers and the lens maker
              ' skip it.
              If IsCharSetUTF8(p(x)) = True Then
                p(x) = ConvertUTF82Ansi(p(x))
              End If
            End If
          Else
            p(x) = ""
          End If
        Case qi.gdo("")
          'Artist (0x13B)
          If isTiff = True Then
            ' Artist, like Software, is read from page 0, and a missing tag gives empty text.
            g = m.Page(0).Tag(315)
            If g Is Nothing Then
              p(x) = ""
            Else
              p(x) = ASCIIZ(g.Value)
              If IsCharSetUTF8(p(x)) = True Then
                p(x) = ConvertUTF82Ansi(p(x))
              End If
            End If
          Else
            p(x) = ""
          End If
        Case qi.gdo("")
          'Opnametijd Datum
          If isTiff = True Then
            '0x9003
            If i Is Nothing Then
              p(x) = ""
            Else
              ' Tag 36867 holds the capture date-time. The three placeholders from here differ
              ' only in the DateFormat used. A value that ConvertExifDateTimeToDate cannot convert
              ' is caught and becomes empty text instead of an exception.
              g = i.Tag(36867)
              If g Is Nothing Then
                p(x) = ""
              Else
                Try
                  p(x) = FormatDateTime(RenraRia.Picture.Picture.ConvertExifDateTimeToDate(CStr(g.Value)), DateFormat.GeneralDate)
                Catch
                  p(x) = ""
                End Try
              End If
            End If
          Else
            p(x) = ""
          End If
        Case qi.gdo("`Ţɶͤ")
          'Opnametijd Datum (korte notatie)
          If isTiff = True Then
            '0x9003
            If i Is Nothing Then
              p(x) = ""
            Else
              g = i.Tag(36867)
              If g Is Nothing Then
                p(x) = ""
              Else
                Try
                  p(x) = FormatDateTime(RenraRia.Picture.Picture.ConvertExifDateTimeToDate(CStr(g.Value)), DateFormat.ShortDate)
                Catch
                  p(x) = ""
                End Try
              End If
            End If
          Else
            p(x) = ""
          End If
        Case qi.gdo("pŪɯͤ")
          'Opnametijd Tijd
          If isTiff = True Then
            '0x9003
            If i Is Nothing Then
              p(x) = ""
            Else
              g = i.Tag(36867)
              If g Is Nothing Then
                p(x) = ""
              Else
                Try
                  p(x) = FormatDateTime(RenraRia.Picture.Picture.ConvertExifDateTimeToDate(CStr(g.Value)), DateFormat.ShortTime)
                Catch
                  p(x) = ""
                End Try
              End If
            End If
          Else
            p(x) = ""
          End If
        Case qi.gdo("")
          'Copyright (eerste deel)
          If isTiff = True Then
            g = m.Page(0).Tag(33432)
            If g Is Nothing Then
              p(x) = ""
            Else
              ' Only the text before the first separator is kept. A value without a separator is
              ' kept whole.
              p(x) = Split(CStr(g.Value), qi.gdo(ChrW(1)))(0)
              If IsCharSetUTF8(p(x)) = True Then
                p(x) = ConvertUTF82Ansi(p(x))
              End If
            End If
          Else
            p(x) = ""
          End If
        Case qi.gdo("")
          'Copyright (tweede deel)
          If isTiff = True Then
            g = m.Page(0).Tag(33432)
            If g Is Nothing Then
              p(x) = ""
            Else
              ' The second part is taken only when the separator occurs, so a one-part value gives
              ' empty text here. Any text after a second separator is dropped.
              If InStr(CStr(g.Value), qi.gdo(ChrW(1))) > 0 Then
                p(x) = Split(CStr(g.Value), qi.gdo(ChrW(1)))(1)
                If IsCharSetUTF8(p(x)) = True Then
                  p(x) = ConvertUTF82Ansi(p(x))
                End If
              Else
                p(x) = ""
              End If
            End If
          Else
            p(x) = ""
          End If
        Case qi.gdo("")
          'Beschrijving (0x10E)
          If isTiff = True Then
            ' The image description is read from page 0 and handled like Software and Artist.
            g = m.Page(0).Tag(270)
            If g Is Nothing Then
              p(x) = ""
            Else
              p(x) = ASCIIZ(g.Value)
              If IsCharSetUTF8(p(x)) = True Then
                p(x) = ConvertUTF82Ansi(p(x))
              End If
            End If
          Else
            p(x) = ""
          End If
        Case qi.gdo("")
          'Naam eigenaar camera
          If isTiff = True Then
            '0xA430
            If i Is Nothing Then
              p(x) = ""
            Else
              g = i.Tag(42032)
              If g Is Nothing Then
                p(x) = ""
              Else
                ' The owner name is also trimmed of surrounding whitespace after ASCIIZ, which
                ' Software and Artist are not.
                p(x) = ASCIIZ(g.Value).Trim
                If IsCharSetUTF8(p(x)) = True Then
                  p(x) = ConvertUTF82Ansi(p(x))
                End If
              End If
            End If
          Else
            p(x) = ""
          End If
        Case qi.gdo("")
          'Serienummer camera
          If isTiff = True Then
            '0xA431
            If i Is Nothing Then
              p(x) = ""
            Else
              g = i.Tag(42033)
              If g Is Nothing Then
                p(x) = ""
              Else
                ' The camera serial number is trimmed but gets no UTF-8 conversion.
                p(x) = ASCIIZ(g.Value).Trim
              End If
            End If
          Else
            p(x) = ""
          End If
        Case qi.gdo("")
          'Lensspecificatie
          If isTiff = True Then
            '0xA432
            If i Is Nothing Then
              p(x) = ""
            Else
              ' z is read again through the page-0 pointer tag instead of from i. The Try below
              ' turns any failure while reading it into empty text.
              Dim z As IFD = m.Page(0).Tag(34665).Value
              Try
                g = z.Tag(42034)
                If g Is Nothing Then
                  p(x) = ""
                  Exit Select
                End If
                ' The lens tag is read as rationals, taken as four values: the minimum and maximum
                ' focal length, then the f-numbers at those two ends, the order of the Exif lens
                ' specification.
                Dim lensSpec As Bruch_UINT() = TryCast(g.Value, Bruch_UINT())
                If lensSpec Is Nothing OrElse lensSpec.Length < 4 Then
                  Return Nothing
                Else
                  Dim bereik As String = Nothing
                  ' Equal values collapse to one number. For example, 18/1, 55/1, 35/10, 56/10
                  ' give "18", the qi.gdo separator, "55", the qi.gdo suffix, then "3.5", the
                  ' separator and "5.6". With 50/1, 50/1, 18/10, 18/10, only "50", the suffix and
                  ' "1.8" remain. Each value is rounded to one decimal and printed in the current
                  ' culture's number format.
                  Select Case lensSpec(0).ToDouble = lensSpec(1).ToDouble
                    Case True
                      'Het eerste en het tweede item zijn gelijk
                      bereik = Math.Round(lensSpec(0).ToDouble, 1).ToString & qi.gdo("&Ũɩ̣ѤԮ")
                    Case False
                      bereik = Math.Round(lensSpec(0).ToDouble, 1).ToString & qi.gdo(",") & Math.Round(lensSpec(1).ToDouble, 1).ToString & qi.gdo("&Ũɩ̣ѤԮ")
                  End Select
                  Select Case lensSpec(2).ToDouble = lensSpec(3).ToDouble
                    Case True
                      'Het derde en het vierde item zijn gelijk
                      p(x) = bereik & Math.Round(lensSpec(2).ToDouble, 1).ToString
                    Case False
                      p(x) = bereik & Math.Round(lensSpec(2).ToDouble, 1).ToString & qi.gdo(",") & Math.Round(lensSpec(3).ToDouble, 1).ToString
                  End Select
                End If
              Catch ex As NullReferenceException
                p(x) = ""
              Catch
                p(x) = ""
              End Try
              z = Nothing
            End If
          Else
            p(x) = ""
          End If
        Case qi.gdo("")
          'Fabrikant van de lens
          If isTiff = True Then
            '0xA433
            If i Is Nothing Then
              p(x) = ""
            Else
              g = i.Tag(42035)
              If g Is Nothing Then
                p(x) = ""
              Else
                ' The lens maker is trimmed but gets no UTF-8 conversion, unlike the lens model
                ' below.
                p(x) = ASCIIZ(g.Value).Trim
              End If
            End If
          Else
            p(x) = ""
          End If
        Case qi.gdo("")
          'Model van de lens
          If isTiff = True Then
            '0xA434
            If i Is Nothing Then
              p(x) = ""
            Else
              g = i.Tag(42036)
              If g Is Nothing Then
                p(x) = ""
              Else
                p(x) = ASCIIZ(g.Value).Trim
                If IsCharSetUTF8(p(x)) = True Then
                  p(x) = ConvertUTF82Ansi(p(x))
                End If
              End If
            End If
          Else
            p(x) = ""
          End If
        Case qi.gdo("")
          'Serienummer van de lens
          If isTiff = True Then
            '0xA435
            If i Is Nothing Then
              p(x) = ""
            Else
              g = i.Tag(42037)
              If g Is Nothing Then
                p(x) = ""
              Else
                ' The lens serial number, like the camera serial number, is only trimmed.
                p(x) = ASCIIZ(g.Value).Trim
              End If
            End If
          Else
            p(x) = ""
          End If
        Case qi.gdo("")
          'Bestandstype
          p(x) = _Picture.ImageType.ToString()
          If p(x) Is Nothing Then
            p(x) = ""
          Else
            p(x) = p(x).Trim(ChrW(13), ChrW(10), " "c, ChrW(9))
          End If
          If p(x) IsNot Nothing AndAlso IsCharSetUTF8(p(x)) = True Then
            p(x) = ConvertUTF82Ansi(p(x))
          End If
        Case qi.gdo("")
          'Beelddiepte
          p(x) = _Picture.SourceClass.BitsPerPixel(0).ToString
        Case qi.gdo("{Ť")
          'Jaar
          If isTiff = True Then
            '0x9003
            If i Is Nothing Then
              p(x) = ""
            Else
              g = i.Tag(36867)
              If g Is Nothing Then
                p(x) = ""
              Else
                ' The Exif date-time is text of the form "YYYY:MM:DD hh:mm:ss", so the first four
                ' characters are the year. This placeholder and the next three slice the raw text
                ' and never parse it.
                p(x) = Strings.Left(CStr(g.Value), 4)
              End If
            End If
          Else
            p(x) = ""
          End If
        Case qi.gdo("zŧȳ")
          If isTiff = True Then
            '0x9003
            If i Is Nothing Then
              p(x) = ""
            Else
              g = i.Tag(36867)
              If g Is Nothing Then
                p(x) = ""
              Else
                ' Mid is 1-based, so characters 3 and 4 are the last two digits of the year.
                p(x) = Mid(CStr(g.Value), 3, 2)
              End If
            End If
          Else
            p(x) = ""
          End If
        Case qi.gdo("oŮ")
          If isTiff = True Then
            '0x9003
            If i Is Nothing Then
              p(x) = ""
            Else
              g = i.Tag(36867)
              If g Is Nothing Then
                p(x) = ""
              Else
                ' Characters 6 and 7 are the month.
                p(x) = Mid(CStr(g.Value), 6, 2)
              End If
            End If
          Else
            p(x) = ""
          End If
        Case qi.gdo("fŠ")
          If isTiff = True Then
            '0x9003
            If i Is Nothing Then
              p(x) = ""
            Else
              g = i.Tag(36867)
              If g Is Nothing Then
                p(x) = ""
              Else
                ' Characters 9 and 10 are the day. A shorter value gives fewer characters or empty
                ' text, since Mid does not fail past the end.
                p(x) = Mid(CStr(g.Value), 9, 2)
              End If
            End If
          Else
            p(x) = ""
          End If
        Case qi.gdo("můɮ")
          If isTiff = True Then
            '0x9003
            If i Is Nothing Then
              p(x) = ""
            Else
              g = i.Tag(36867)
              If g Is Nothing Then
                p(x) = ""
              Else
                Try
                  ' The parsed date is formatted with the pattern that qi.gdo returns. A value
                  ' that cannot be parsed gives empty text.
                  p(x) = Format(RenraRia.Picture.Picture.ConvertExifDateTimeToDate(CStr(g.Value)), qi.gdo("IŎɏ͌"))
                Catch
                  p(x) = ""
                End Try
              End If
            End If
          Else
            p(x) = ""
          End If
        Case qi.gdo("mŦɠ")
          If isTiff = True Then
            '0x9003
            If i Is Nothing Then
              p(x) = ""
            Else
              g = i.Tag(36867)
              If g Is Nothing Then
                p(x) = ""
              Else
                Try
                  p(x) = Format(RenraRia.Picture.Picture.ConvertExifDateTimeToDate(CStr(g.Value)), qi.gdo("`ŧɦͥ"))
                Catch
                  p(x) = ""
                End Try
              End If
            End If
          Else
            p(x) = ""
          End If
        Case qi.gdo("uŤ")
          'Week van het jaar
          If isTiff = True Then
            '0x9003
            If i Is Nothing Then
              p(x) = ""
            Else
              g = i.Tag(36867)
              If g Is Nothing Then
                p(x) = ""
              Else
                Try
                  ' With FirstWeekOfYear.Jan1, week 1 is the week holding January 1, and weeks
                  ' start on Sunday. So the first Sunday after January 1 begins week 2, unless
                  ' January 1 is itself a Sunday.
                  p(x) = DatePart(DateInterval.WeekOfYear, RenraRia.Picture.Picture.ConvertExifDateTimeToDate(CStr(g.Value)), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1).ToString
                Catch
                  p(x) = ""
                End Try
              End If
            End If
          Else
            p(x) = ""
          End If
        Case qi.gdo("x")
          'Jaar
          If isTiff = True Then
            '0x9003
            If i Is Nothing Then
              p(x) = ""
            Else
              g = i.Tag(36867)
              If g Is Nothing Then
                p(x) = ""
              Else
                Try
                  ' This year comes from the parsed date, unlike the earlier placeholder that cuts
                  ' the first four characters from the raw text. An unparsable value gives empty
                  ' text here.
                  p(x) = DatePart(DateInterval.Year, RenraRia.Picture.Picture.ConvertExifDateTimeToDate(CStr(g.Value)), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1).ToString
                Catch
                  p(x) = ""
                End Try
              End If
            End If
          Else
            p(x) = ""
          End If
        Case qi.gdo("p")
          'Kwartaal van het jaar
          If isTiff = True Then
            '0x9003
            If i Is Nothing Then
              p(x) = ""
            Else
              g = i.Tag(36867)
              If g Is Nothing Then
                p(x) = ""
              Else
                Try
                  ' The quarter, 1 to 4, of the parsed date.
                  p(x) = DatePart(DateInterval.Quarter, RenraRia.Picture.Picture.ConvertExifDateTimeToDate(CStr(g.Value)), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1).ToString
                Catch
                  p(x) = ""
                End Try
              End If
            End If
          Else
            p(x) = ""
          End If
        Case qi.gdo("")
          'Bestandsnaam
          If String.IsNullOrEmpty(t) = False Then
            ' Only the name part of t is used. An empty or missing t gives empty text for both the
            ' name and the path.
            p(x) = System.IO.Path.GetFileName(t)
          Else
            p(x) = ""
          End If
        Case qi.gdo("bŪɮͤ")
          'Bestandspad
          If String.IsNullOrEmpty(t) = False Then
            p(x) = t
          Else
            p(x) = ""
          End If
        Case qi.gdo("")
          'Programma info
          p(x) = Application.ProductName
        Case qi.gdo("")
          'Eigen opgeslagen commentaar
          If isTiff = True Then
            If i Is Nothing Then
              p(x) = ""
            Else
              ' The user comment tag 37510 of the Exif IFD is passed to
              ' ConvertUserCommentTagToString along with a qi.gdo value. Only i is checked for
              ' Nothing here, not the tag itself.
              p(x) = RenraRia.Picture.Picture.ConvertUserCommentTagToString(i.Tag(37510), qi.gdo(""))
            End If
          Else
            p(x) = ""
          End If
        Case qi.gdo("")
          'JPEG comment
          p(x) = JPEGComment()
          If IsCharSetUTF8(p(x)) = True Then
            p(x) = ConvertUTF82Ansi(p(x))
          End If
        Case qi.gdo("")
          'JFIF versie
          p(x) = JFIFVersion()
        Case qi.gdo("")
          'JPEG chroma subsampling 
          p(x) = JPEGSubSampling()
        Case qi.gdo("")
          'JPEG chroma subsampling thumbnail
          p(x) = JPEGThumbSubSampling()
        Case qi.gdo("")
          'JPEG kleurcodering
          p(x) = JPEGCoding()
        Case qi.gdo("")
          'Programma: versieinformatie
          p(x) = Application.ProductVersion
        Case qi.gdo("")
          'Brandpuntsafstand (35 mm equivalent)
          If isTiff = True Then
            If i Is Nothing Then
              p(x) = ""
            Else
              '0xA405
              g = i.Tag(41989)
              ' A 35 mm equivalent stored in tag 41989 is used as it is. Only when that tag is
              ' absent is a value computed from the real focal length below.
              If g IsNot Nothing Then
                Try
                  p(x) = CStr(g.Value)
                Catch
                  p(x) = ""
                End Try
              Else
                '0x920A
                g = i.Tag(37386)
                If g Is Nothing Then
                  p(x) = ""
                Else
                  ' The focal length (37386) is multiplied by a factor looked up in the lens data
                  ' settings. The lookup key is built from the Make (271) and Model (272) tags of
                  ' page 0: each tag's text is cut at its first NUL, two control characters in it
                  ' are replaced, and the two parts are joined with a qi.gdo separator.
                  Dim brennweite As Double = DirectCast(g.Value, Bruch).ToDouble
                  Dim crop As String = ""
                  Dim d As IFD = m.Page(0)
                  g = d.Tag(271) '0x10F
                  If g IsNot Nothing Then
                    crop = CStr(g.Value).Replace(qi.gdo(ChrW(12)), qi.gdo("!")).Replace(qi.gdo(ChrW(11)), qi.gdo("!")).Split(ChrW(0))(0)
                  End If
                  g = d.Tag(272) '0x110
                  If g IsNot Nothing Then
                    crop &= qi.gdo("/") & CStr(g.Value).Replace(qi.gdo(ChrW(12)), qi.gdo("!")).Replace(qi.gdo(ChrW(11)), qi.gdo("!")).Split(ChrW(0))(0)
                  End If
                  d = Nothing
                  ' When neither Make nor Model is present, a fixed qi.gdo text is shown instead
                  ' of a number.
                  If String.IsNullOrEmpty(crop) = True Then
                    p(x) = qi.gdo("&ĨȤ")
                  Else
                    Dim l As INI.Section = RenraRia.Camera.LensDataSettings.LensData()
                    ' A missing key gives empty text. Example: focal length 50 with factor "1.6"
                    ' gives Val("1.6") * 50 = 80, rounded to whole millimetres as "80". Val reads
                    ' "." as the decimal point regardless of culture.
                    Dim mult As String = l.KeyExt(crop.Trim, qi.gdo(""))
                    If String.IsNullOrEmpty(mult) = True Then
                      p(x) = ""
                    Else
                      p(x) = Math.Round((Val(mult) * brennweite), 0).ToString
                    End If
                    l = Nothing
                  End If
                End If
              End If
            End If
          Else
            p(x) = ""
          End If
        Case qi.gdo("")
          'IPTC code
          If isIPTC = True Then
            If q Is Nothing Then
              p(x) = ""
            Else
              ' The result is the name of the IPTC code sequence, and no sequence gives empty
              ' text.
              Dim c As EscapeSequence = q.CodeSequence
              If c Is Nothing Then
                p(x) = ""
              Else
                p(x) = c.Name
              End If
            End If
          Else
            p(x) = ""
          End If
        Case qi.gdo("iŢɩͤ")
          'Meta info -> Informatie -> Afbeelding -> Naam
          If isTiff = True Then
            If m Is Nothing Then
              p(x) = ""
            Else
              ' Unlike the lens-factor key, the Make and Model placeholders only trim spaces and
              ' NULs at both ends and get no UTF-8 conversion.
              g = m.Page(0).Tag(271) '0x10F
              If g Is Nothing Then
                p(x) = ""
              Else
                p(x) = CStr(g.Value)
                If String.IsNullOrEmpty(p(x)) = False Then
                  p(x) = p(x).Trim(" "c, ChrW(0))
                End If
              End If
            End If
          Else
            p(x) = ""
          End If
        Case qi.gdo("hūɧͧѭ")
          'Meta info -> Informatie -> Afbeelding -> Titel (afbeelding)
          If isTiff = True Then
            If m Is Nothing Then
              p(x) = ""
            Else
              g = m.Page(0).Tag(272) '0x110
              If g Is Nothing Then
                p(x) = ""
              Else
                p(x) = CStr(g.Value)
                If String.IsNullOrEmpty(p(x)) = False Then
                  p(x) = p(x).Trim(" "c, ChrW(0))
                End If
              End If
            End If
          Else
            p(x) = ""
          End If
        Case qi.gdo("")
          'Fabrikant uit de MakerNote
          p(x) = ""
          If isTiff = True Then
            If m IsNot Nothing Then
              ' The maker name is set only when tag 37500 of the Exif IFD was parsed into a
              ' MakerNotes object. Any other value leaves the text empty.
              g = m.GetIFDByDef(IFDPos.ExifIFD).Tag(37500)
              If g IsNot Nothing Then
                If TypeOf g.Value Is RenraRia.Picture.MakerNotes Then
                  Dim c As RenraRia.Picture.MakerNotes = DirectCast(g.Value, RenraRia.Picture.MakerNotes)
                  p(x) = c.Manufactor
                  c = Nothing
                End If
              End If
            End If
          End If
        Case Else
          ' Names not matched above go to _ExifTranslate only when it exists, the name contains
          ' the qi.gdo("/") text, and a Tiff was given. Otherwise, and whenever a branch below
          ' ends with Exit Select, execution reaches the final assignment and the placeholder
          ' becomes empty.
          If _ExifTranslate Is Nothing Then
          ElseIf p(x).Contains(qi.gdo("/")) = False Then
          ElseIf isTiff = False Then
          Else
            ' The name is split at "." into fields. In the MakerNotes form the fields are: the
            ' selector; the Make; the Model, or a qi.gdo("+") token that skips the Model test; a
            ' numeric index; the entry name; an optional trimming mode; and an optional fallback
            ' text.
            Dim parts() As String = p(x).Split("."c)
            Select Case parts(0).ToLower
              Case qi.gdo("oů")
                'MakerNotes
                If parts.Length < 5 Then
                  Exit Select
                End If
                If IsNumeric(parts(3)) = False Then
                  Exit Select
                End If
                Dim d As IFD = m.Page(0)
                g = d.Tag(271) '0x10F
                If g Is Nothing Then Exit Select
                ' The Make field is compared, case-sensitively, with the Make tag after every
                ' qi.gdo("/") text has been removed from the tag. On a mismatch the seventh field
                ' is the fallback, and a missing seventh field or one equal to the qi.gdo("+")
                ' token gives empty text.
                If g.Value.ToString.Replace(qi.gdo("/"), "") = parts(1) Then
                  If i Is Nothing Then
                    p(x) = ""
                  Else
                    g = d.Tag(272) '0x110
                    If g Is Nothing Then
                      p(x) = ""
                    ElseIf parts(2) = qi.gdo("+") OrElse g.Value.ToString.Replace(qi.gdo("/"), "") = parts(2) Then
                      ' GetStrValue returning Nothing means the entry has no value, and the
                      ' fallback rule applies. Otherwise the optional sixth field chooses the
                      ' trimming: both ends, cut at the first NUL, trailing spaces only, or
                      ' leading spaces only. An unknown mode leaves the value unchanged.
                      p(x) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.MakerNotes, parts(4), CInt(parts(3)), True)
                      If p(x) Is Nothing Then
                        If parts.Length <= 6 Then
                          p(x) = ""
                        Else
                          Select Case parts(6)
                            Case qi.gdo("+")
                              p(x) = ""
                            Case Else
                              p(x) = parts(6)
                          End Select
                        End If
                        Continue For
                      End If
                      If parts.Length > 5 Then
                        Select Case parts(5).ToLower
                          Case qi.gdo("pűɫͬ")
                            p(x) = p(x).Trim
                          Case qi.gdo("")
                            p(x) = p(x).Split(ChrW(0))(0)
                          Case qi.gdo("wŰɱͫѬ")
                            p(x) = p(x).TrimEnd(" "c)
                          Case qi.gdo("iŰɱͫѬ")
                            p(x) = p(x).TrimStart(" "c)
                        End Select
                      End If
                    Else
                      If parts.Length <= 6 Then
                        p(x) = ""
                      Else
                        Select Case parts(6)
                          Case qi.gdo("+")
                            p(x) = ""
                          Case Else
                            p(x) = parts(6)
                        End Select
                      End If
                      Continue For
                    End If
                  End If
                  d = Nothing
                  ' Continue For skips the clearing at the end of Case Else, so the value set
                  ' above is kept. An Exif IFD that is Nothing still clears it.
                  Continue For
                Else
                  If parts.Length <= 6 Then
                    p(x) = ""
                  Else
                    Select Case parts(6)
                      Case qi.gdo("+")
                        p(x) = ""
                      Case Else
                        p(x) = parts(6)
                    End Select
                  End If
                  Continue For
                End If
              Case qi.gdo("jŤɥ")
                'IFD
                Select Case parts.Length
                  Case 2
                    p(x) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.IFD, parts(1), 0, True)
                    If p(x) Is Nothing Then
                      p(x) = ""
                    End If
                    Continue For
                  Case 3
                    If IsNumeric(parts(1)) = False Then
                      Exit Select
                    End If
                    p(x) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.IFD, parts(2), CInt(parts(1)), True)
                    If p(x) Is Nothing Then
                      p(x) = ""
                    End If
                    Continue For
                  Case 4
                    If IsNumeric(parts(1)) = False Then
                      Exit Select
                    End If
                    p(x) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.IFD, parts(2), CInt(parts(1)), True)
                    ' With four fields, a missing value gives empty text, because only a fifth
                    ' field carries a fallback.
                    If p(x) Is Nothing Then
                      p(x) = ""
                      Continue For
                    End If
                    Select Case parts(3).ToLower
                      Case qi.gdo("pűɫͬ")
                        p(x) = p(x).Trim
                      Case qi.gdo("")
                        p(x) = p(x).Split(ChrW(0))(0)
                      Case qi.gdo("wŰɱͫѬ")
                        p(x) = p(x).TrimEnd(" "c)
                      Case qi.gdo("iŰɱͫѬ")
                        p(x) = p(x).TrimStart(" "c)
                    End Select
                    Continue For
                  Case 5
                    If IsNumeric(parts(1)) = False Then
                      Exit Select
                    End If
                    p(x) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.IFD, parts(2), CInt(parts(1)), True)
                    If p(x) Is Nothing Then
                      ' The fallback replaces a missing value, except that the qi.gdo("+") token
                      ' stands for empty text.
                      Select Case parts(4)
                        Case qi.gdo("+")
                          p(x) = ""
                        Case Else
                          p(x) = parts(4)
                      End Select
                      Continue For
                    End If
                    Select Case parts(3).ToLower
                      Case qi.gdo("pűɫͬ")
                        p(x) = p(x).Trim
                      Case qi.gdo("")
                        p(x) = p(x).Split(ChrW(0))(0)
                      Case qi.gdo("wŰɱͫѬ")
                        p(x) = p(x).TrimEnd(" "c)
                      Case qi.gdo("iŰɱͫѬ")
                        p(x) = p(x).TrimStart(" "c)
                    End Select
                    Continue For
                End Select
              Case qi.gdo("aŻɫͧ")
                'EXIF
                Select Case parts.Length
                  Case 2
                    p(x) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.Exif, parts(1), 0, True)
                    If p(x) Is Nothing Then
                      p(x) = ""
                    End If
                    Continue For
                  Case 3
                    If IsNumeric(parts(1)) = False Then
                      Exit Select
                    End If
                    p(x) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.Exif, parts(2), CInt(parts(1)), True)
                    If p(x) Is Nothing Then
                      p(x) = ""
                    End If
                    Continue For
                  Case 4
                    If IsNumeric(parts(1)) = False Then
                      Exit Select
                    End If
                    p(x) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.Exif, parts(2), CInt(parts(1)), True)
                    If p(x) Is Nothing Then
                      p(x) = ""
                      Continue For
                    End If
                    Select Case parts(3).ToLower
                      Case qi.gdo("pűɫͬ")
                        p(x) = p(x).Trim
                      Case qi.gdo("")
                        p(x) = p(x).Split(ChrW(0))(0)
                      Case qi.gdo("wŰɱͫѬ")
                        p(x) = p(x).TrimEnd(" "c)
                      Case qi.gdo("iŰɱͫѬ")
                        p(x) = p(x).TrimStart(" "c)
                    End Select
                    Continue For
                  Case 5
                    If IsNumeric(parts(1)) = False Then
                      Exit Select
                    End If
                    p(x) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.Exif, parts(2), CInt(parts(1)), True)
                    If p(x) Is Nothing Then
                      Select Case parts(4)
                        Case qi.gdo("+")
                          p(x) = ""
                        Case Else
                          p(x) = parts(4)
                      End Select
                      Continue For
                    End If
                    Select Case parts(3).ToLower
                      Case qi.gdo("pűɫͬ")
                        p(x) = p(x).Trim
                      Case qi.gdo("")
                        p(x) = p(x).Split(ChrW(0))(0)
                      Case qi.gdo("wŰɱͫѬ")
                        p(x) = p(x).TrimEnd(" "c)
                      Case qi.gdo("iŰɱͫѬ")
                        p(x) = p(x).TrimStart(" "c)
                    End Select
                    Continue For
                End Select
              Case qi.gdo("jŭɱ")
                'IOP
                Select Case parts.Length
                  Case 2
                    p(x) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.IOP, parts(1), 0, True)
                    If p(x) Is Nothing Then
                      p(x) = ""
                    End If
                    Continue For
                  Case 3
                    If IsNumeric(parts(1)) = False Then
                      Exit Select
                    End If
                    p(x) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.IOP, parts(2), CInt(parts(1)), True)
                    If p(x) Is Nothing Then
                      p(x) = ""
                    End If
                    Continue For
                  ' For IOP the four-field and five-field forms share one branch, and only the
                  ' five-field form carries a fallback.
                  Case 4, 5
                    If IsNumeric(parts(1)) = False Then
                      Exit Select
                    End If
                    p(x) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.IOP, parts(2), CInt(parts(1)), True)
                    If p(x) Is Nothing Then
                      If parts.Length = 5 Then
                        Select Case parts(4)
                          Case qi.gdo("+")
                            p(x) = ""
                          Case Else
                            p(x) = parts(4)
                        End Select
                      Else
                        p(x) = ""
                      End If
                      Continue For
                    End If
                    Select Case parts(3).ToLower
                      Case qi.gdo("pűɫͬ")
                        p(x) = p(x).Trim
                      Case qi.gdo("")
                        p(x) = p(x).Split(ChrW(0))(0)
                      Case qi.gdo("wŰɱͫѬ")
                        p(x) = p(x).TrimEnd(" "c)
                      Case qi.gdo("iŰɱͫѬ")
                        p(x) = p(x).TrimStart(" "c)
                    End Select
                    Continue For
                End Select
              Case qi.gdo("dŲɲ")
                'GPS
                Select Case parts.Length
                  Case 2
                    p(x) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.GPS, parts(1), 0, True)
                    If p(x) Is Nothing Then
                      p(x) = ""
                    End If
                    Continue For
                  Case 3
                    If IsNumeric(parts(1)) = False Then
                      Exit Select
                    End If
                    p(x) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.GPS, parts(2), CInt(parts(1)), True)
                    If p(x) Is Nothing Then
                      p(x) = ""
                    End If
                    Continue For
                  Case 4, 5
                    If IsNumeric(parts(1)) = False Then
                      Exit Select
                    End If
                    p(x) = _ExifTranslate.GetStrValue(ExifInfoBook.DefinitionList.GPS, parts(2), CInt(parts(1)), True)
                    If p(x) Is Nothing Then
                      If parts.Length = 5 Then
                        Select Case parts(4)
                          Case qi.gdo("+")
                            p(x) = ""
                          Case Else
                            p(x) = parts(4)
                        End Select
                      Else
                        p(x) = ""
                      End If
                      Continue For
                    End If
                    Select Case parts(3).ToLower
                      Case qi.gdo("pűɫͬ")
                        p(x) = p(x).Trim
                      Case qi.gdo("")
                        p(x) = p(x).Split(ChrW(0))(0)
                      Case qi.gdo("wŰɱͫѬ")
                        p(x) = p(x).TrimEnd(" "c)
                      Case qi.gdo("iŰɱͫѬ")
                        p(x) = p(x).TrimStart(" "c)
                    End Select
                    Continue For
                End Select
              Case Else
                ' Without an IPTC object, any other name keeps its own text, without the "%"
                ' signs, instead of being cleared.
                If isIPTC = False Then Continue For

                Select Case parts(0).ToLower
                  Case qi.gdo("mųɶ͢")
                    If q Is Nothing Then Exit Select
                    ' q.Tag returns every dataset with that name. The value type of the first
                    ' entry decides how all entries are converted, and the results are joined with
                    ' a qi.gdo separator. An empty array falls through, and the placeholder is
                    ' cleared.
                    Dim tag() As IPTCTag = q.Tag(parts(1))
                    Dim lastIndex As Int32 = tag.GetUpperBound(0)
                    Select Case lastIndex
                      Case -1
                      Case Else
                        Dim ar(tag.GetUpperBound(0)) As String
                        Select Case tag(0).ValueType
                          Case IPTCValueType.String
                            For c As Integer = 0 To tag.GetUpperBound(0)
                              ar(c) = CStr(tag(c).Value)
                            Next
                          Case IPTCValueType.Binary
                            For c As Integer = 0 To tag.GetUpperBound(0)
                              ' Binary values are read as text through getASCIIZ(0, 0).
                              ar(c) = DirectCast(tag(c).Value, Binary).getASCIIZ(0, 0)
                            Next
                          Case IPTCValueType.Date
                            For c As Integer = 0 To tag.GetUpperBound(0)
                              ' Date values are formatted with the pattern that qi.gdo returns.
                              ar(c) = CDate(tag(c).Value).ToString(qi.gdo("nŭȦ͊ыԫٽݺࡻॸ"))
                            Next
                          Case IPTCValueType.Integer
                            For c As Integer = 0 To tag.GetUpperBound(0)
                              ar(c) = CStr(tag(c).Value)
                            Next
                          Case IPTCValueType.Byte
                            For c As Integer = 0 To tag.GetUpperBound(0)
                              ar(c) = CStr(tag(c).Value)
                            Next
                          Case IPTCValueType.UShort
                            For c As Integer = 0 To tag.GetUpperBound(0)
                              ar(c) = CStr(tag(c).Value)
                            Next
                          Case IPTCValueType.UTCDateTime
                            For c As Integer = 0 To tag.GetUpperBound(0)
                              ar(c) = DirectCast(tag(c).Value, UTCDateTime).ToString
                            Next
                          ' A value type of Nothing clears the placeholder and skips the join.
                          Case IPTCValueType.Nothing
                            p(x) = ""
                            Continue For
                        End Select
                        p(x) = String.Join(qi.gdo(""), ar)
                        Continue For
                    End Select
                  Case Else
                    ' With an IPTC object present, an unknown selector also keeps the name's own
                    ' text.
                    Continue For
                End Select
            End Select
          End If
          ' Every Case Else path that did not Continue For ends here, including failed checks, so
          ' any unresolved name is cleared.
          p(x) = ""
      End Select
    Next

    g = Nothing
    i = Nothing
    ' As soon as any placeholder holds text, the joined result is returned.
    For x As Integer = 1 To p.GetUpperBound(0) Step 2
      If String.IsNullOrEmpty(p(x)) = False Then
        Return String.Join(qi.gdo(""), p)
      End If
    Next

    ' When every placeholder is empty, w chooses between Nothing and the joined literal text, so a
    ' caller can tell a template that found no data from one that did.
    If w = True Then
      Return Nothing
    Else
      Return String.Join(qi.gdo(""), p)
    End If
  End Function


End Class
End Namespace
