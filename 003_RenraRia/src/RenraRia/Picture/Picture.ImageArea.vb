Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO

' Members of 3-PIC's picture classes that the viewer, the editor, the stereo dialog and the
' save dialog (area 5-IMG) call and that these classes do not hold (written new from their callers).

Namespace RenraRia.Picture

    Partial Public Class Picture

#Region "Pages and image support"

        ''' <summary>
        ''' The page with the most pixels (multi-page formats); 0 for all others.
        ''' </summary>
        Public ReadOnly Property PageMaxRes As Integer
            Get
                ' Only a JPEG XR reader has several pages to compare; every other source reports
                ' page 0.
                If TypeOf _Source Is JPEGXR Then
                    Dim x As JPEGXR = CType(_Source, JPEGXR)
                    ' bestPixels starts at -1, so the first page that decodes wins even at zero
                    ' size. Because the comparison is strict, ties keep the earlier page.
                    Dim best As Integer = 0, bestPixels As Long = -1
                    For p As Integer = 0 To x.Pages - 1
                        Try
                            Dim i As Image = CType(x.Picture(p), Image)
                            ' The product is computed in Long so large pages cannot overflow
                            ' Integer.
                            If i IsNot Nothing AndAlso CLng(i.Width) * i.Height > bestPixels Then
                                bestPixels = CLng(i.Width) * i.Height
                                best = p
                            End If
                        Catch ex As Exception
                        End Try
                    Next
                    Return best
                End If
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' How the format's reader prefers to give its image (GDI+ bitmap or WPF BitmapSource).
        ''' </summary>
        Public Function PreferredImageSupport() As SupportedFeatures
            ' Only a MetaPicture reader is asked. A failure there falls back to GDI+, like every
            ' other reader does.
            If TypeOf _Source Is MetaPicture Then
                Try
                    Return CType(_Source, MetaPicture).PreferredImageSupport()
                Catch ex As Exception
                End Try
            End If
            Return SupportedFeatures.GDIPlus
        End Function

        ''' <summary>
        ''' True where the picture's format gives its image as a WPF BitmapSource.
        ''' </summary>
        Public ReadOnly Property CanBitmapSource As Boolean
            Get
                ' The result is a flag set, so a format can offer both GDI+ and BitmapSource.
                Return (PreferredImageSupport() And SupportedFeatures.BitmapSource) <> 0
            End Get
        End Property

        ''' <summary>
        ''' The image of a page as WPF BitmapSource: the file's bytes decoded by WPF, else the GDI+
        ''' image passed through PNG.
        ''' </summary>
        Public ReadOnly Property BitmapSource(Optional ByVal Page As Integer = 0) As System.Windows.Media.Imaging.BitmapSource
            Get
                If _Data IsNot Nothing Then
                    Try
                        ' OnLoad decodes the whole frame at once, so the returned frame does not
                        ' depend on the memory stream afterwards.
                        Dim d As System.Windows.Media.Imaging.BitmapDecoder = System.Windows.Media.Imaging.BitmapDecoder.Create(New MemoryStream(_Data),
                            System.Windows.Media.Imaging.BitmapCreateOptions.PreservePixelFormat, System.Windows.Media.Imaging.BitmapCacheOption.OnLoad)
                        ' The page is clamped to the available frames: with 2 frames, Page 5 gives
                        ' frame 1 and -1 gives frame 0.
                        If d.Frames.Count > 0 Then Return d.Frames(Math.Max(0, Math.Min(Page, d.Frames.Count - 1)))
                    Catch ex As Exception
                    End Try
                End If
                ' This path is used when there are no file bytes or WPF cannot decode them, and it
                ' goes through the GDI+ bitmap of the page.
                Return ToBitmapSource(Bitmap(Page))
            End Get
        End Property

        ''' <summary>
        ''' PNG keeps the pixels and alpha without loss.
        ''' </summary>
        Protected Shared Function ToBitmapSource(ByVal b As Bitmap) As System.Windows.Media.Imaging.BitmapSource
            If b Is Nothing Then Return Nothing
            Using m As New MemoryStream
                b.Save(m, ImageFormat.Png)
                m.Position = 0
                ' OnLoad is required because the Using block disposes the stream as soon as the
                ' frame is returned, and a lazily decoded frame would then read from a closed
                ' stream.
                Return System.Windows.Media.Imaging.BitmapFrame.Create(m, System.Windows.Media.Imaging.BitmapCreateOptions.PreservePixelFormat,
                                                                     System.Windows.Media.Imaging.BitmapCacheOption.OnLoad)
            End Using
        End Function

        ''' <summary>
        ''' Turns 'Image' as the Exif orientation (1 to 8) asks.
        ''' </summary>
        Public Shared Sub ExifRotate(ByRef Image As Bitmap, ByVal Orientation As Integer)
            If Image Is Nothing Then Exit Sub
            ' Orientation 1 (normal) and any value outside 2..8 leave the image as it is. For
            ' example, 6 turns it 90° clockwise and 8 turns it 270°.
            Select Case Orientation
                Case 2 : Image.RotateFlip(RotateFlipType.RotateNoneFlipX)
                Case 3 : Image.RotateFlip(RotateFlipType.Rotate180FlipNone)
                Case 4 : Image.RotateFlip(RotateFlipType.RotateNoneFlipY)
                Case 5 : Image.RotateFlip(RotateFlipType.Rotate90FlipX)
                Case 6 : Image.RotateFlip(RotateFlipType.Rotate90FlipNone)
                Case 7 : Image.RotateFlip(RotateFlipType.Rotate270FlipX)
                Case 8 : Image.RotateFlip(RotateFlipType.Rotate270FlipNone)
            End Select
        End Sub

        ''' <summary>
        ''' Builds a new thumbnail in the picture (JPEG, TIFF, WebP, JPEG XR); False where the format has none.
        ''' </summary>
        Public Function ThumbnailCreate(ByVal Kind As ThumbType, ByVal Method As JPEG.ThumbCreate) As Boolean
            If _Source Is Nothing Then Return False
            Try
                ' The call is made late-bound on the reader, so a reader type without
                ' ThumbnailCreate raises MissingMemberException, which is reported as False. Other
                ' exceptions propagate.
                Return CBool(_Source.ThumbnailCreate(Kind, Method))
            Catch ex As MissingMemberException
                Return False
            End Try
        End Function

#End Region

#Region "Stereo pairs"

        ''' <summary>
        ''' The two pictures of a stereo pair at their own size.
        ''' </summary>
        Public Sub Get3DSingleImages(ByRef LeftImage As Bitmap, ByRef RightImage As Bitmap)
            ' Hands the work to the six-argument overload, passing zero and Type.Nothing for the
            ' remaining arguments.
            Get3DSingleImages(LeftImage, RightImage, 0, 0, Type.Nothing, 0)
        End Sub

        ''' <summary>
        ''' The two pictures of a stereo pair as WPF BitmapSources.
        ''' </summary>
        Public Sub Get3DSingleImages(ByRef LeftImage As System.Windows.Media.Imaging.BitmapSource, ByRef RightImage As System.Windows.Media.Imaging.BitmapSource)
            Dim l As Bitmap = Nothing, r As Bitmap = Nothing
            Get3DSingleImages(l, r, 0, 0, Type.Nothing, 0)
            ' Each bitmap is converted separately; a Nothing bitmap gives a Nothing BitmapSource.
            LeftImage = ToBitmapSource(l)
            RightImage = ToBitmapSource(r)
        End Sub

        ''' <summary>
        ''' The two pictures of a stereo pair; False where the picture holds no pair. LeftRotate and
        ''' RightRotate get the Exif orientation of the picture (the pictures are given unturned).
        ''' </summary>
        Public Function Get3DSingleImages(ByRef LeftImage As Bitmap, ByRef RightImage As Bitmap, ByRef LeftRotate As Integer, ByRef RightRotate As Integer) As Boolean
            ' The outputs are cleared first, so a failing call returns False with both images
            ' Nothing.
            LeftImage = Nothing : RightImage = Nothing
            Try
                Get3DSingleImages(LeftImage, RightImage, 0, 0, Type.Nothing, 0)
            Catch ex As Exception
                Return False
            End Try
            ' Both halves get the orientation of the whole picture, because the pair shares one
            ' Exif orientation.
            LeftRotate = CInt(Orientation)
            RightRotate = LeftRotate
            ' This is True only when both halves were produced.
            Return LeftImage IsNot Nothing AndAlso RightImage IsNot Nothing
        End Function

        ''' <summary>
        ''' An MPO from two prepared JPEG pictures (their Exif, thumbnails and markers are kept).
        ''' </summary>
        Public Shared Function Create3DPicture(ByVal LeftImage As JPEG, ByVal RightImage As JPEG, ByVal Target As Type, ByVal Quality As Integer,
                                               ByVal Rotation As Types.Bruch_INT, ByVal Convergence As Types.Bruch_INT, ByVal Distance As Types.Bruch_UINT) As Picture
            If LeftImage Is Nothing OrElse RightImage Is Nothing Then Return Nothing
            ' Every target except MPO is built from the decoded pictures through the Image-based
            ' overload.
            If Target <> Type.MPO Then
                Return Create3DPicture(LeftImage.Picture, RightImage.Picture, Target, Quality, Rotation, Convergence, Distance)
            End If
            ' The right picture is added into LeftImage, so LeftImage itself is changed and
            ' becomes the source of the returned MPO Picture.
            LeftImage.MPOAddStereoPicture(RightImage, Rotation, Convergence, Distance)
            Return New Picture(LeftImage, Type.MPO)
        End Function

#End Region

#Region "Text with the picture's data"

        ''' <summary>
        ''' Replaces the variables that the print dialog offers for texts (frmPrint's list: %Name% ...
        ''' %EXIF-...%, %BitsPerSample% ..., and the date parts %A% ... %P% of the Exif date taken, else
        ''' of the file's date). Other %...% pairs are left for FormattedTextByMetaData and the caller.
        ''' </summary>
        Public Shared Function FormattedTextByPrintVariables(ByVal Text As String, ByVal Exif As Tiff, ByVal FileName As String) As String
            ' Text without any "%" is returned unchanged, which skips the Exif lookups.
            If String.IsNullOrEmpty(Text) OrElse Text.IndexOf("%"c) < 0 Then Return Text
            ' After the split, even indices hold literal text and odd indices hold the text
            ' between a pair of "%". For "Shot %Y%-%X%" this gives {"Shot ", "Y", "-", "X", ""},
            ' so "Y" and "X" are candidate names.
            Dim p As String() = Text.Split("%"c)
            Dim page0 As IFD = Nothing, exifIFD As IFD = Nothing, gps As IFD = Nothing
            If Exif IsNot Nothing Then
                Try
                    page0 = Exif.GetIFDByDef(IFDPos.Page0)
                    exifIFD = Exif.GetIFDByDef(IFDPos.ExifIFD)
                    ' A missing directory stays Nothing, and TagText and GPSText turn Nothing into
                    ' an empty string.
                    gps = Exif.GetIFDByDef(IFDPos.GPSIFD)
                Catch ex As Exception
                End Try
            End If
            Dim taken As Date = Date.MinValue
            Dim sTaken As String = TagText(exifIFD, ExifTag.DateTimeOriginal)
            If sTaken.Length = 0 Then sTaken = TagText(page0, ExifTag.DateTime)
            If sTaken.Length > 0 Then taken = ConvertExifDateTimeToDate(sTaken)
            ' The date taken falls back from DateTimeOriginal to DateTime, then to the file's last
            ' write time. If all of them fail, taken stays MinValue and every date variable
            ' becomes empty.
            If taken = Date.MinValue AndAlso Not String.IsNullOrEmpty(FileName) AndAlso System.IO.File.Exists(FileName) Then taken = System.IO.File.GetLastWriteTime(FileName)
            Dim c As Globalization.CultureInfo = Globalization.CultureInfo.CurrentCulture
            Dim vals(p.Length - 1) As String

            ' Only odd indices up to p.Length-2 are names. With an odd number of "%" signs the
            ' last odd piece has no closing "%" and is not treated as a variable.
            For i As Integer = 1 To p.Length - 2 Step 2
                Dim v As String = Nothing
                Dim n As String = p(i)
                Select Case n
                    Case "Name" : v = If(FileName Is Nothing, "", System.IO.Path.GetFileNameWithoutExtension(FileName))
                    Case "FileName" : v = If(FileName Is Nothing, "", System.IO.Path.GetFileName(FileName))
                    Case "FilePath" : v = If(FileName, "")
                    Case "FileDirectoryName" : v = If(FileName Is Nothing, "", System.IO.Path.GetDirectoryName(FileName))
                    Case "FileLength"
                        v = If(Not String.IsNullOrEmpty(FileName) AndAlso System.IO.File.Exists(FileName), New System.IO.FileInfo(FileName).Length.ToString(c), "")
                    Case "EXIF-Camera" : v = (TagText(page0, ExifTag.Make) & " " & TagText(page0, ExifTag.Model)).Trim
                    Case "EXIF-Make" : v = TagText(page0, ExifTag.Make)
                    Case "EXIF-Model" : v = TagText(page0, ExifTag.Model)
                    Case "EXIF-SerialNumber" : v = TagText(exifIFD, ExifTag.BodySerialNumber)
                    Case "EXIF-Software" : v = TagText(page0, ExifTag.Software)
                    Case "EXIF-Exposure" : v = TagText(exifIFD, ExifTag.ExposureTime)
                    Case "EXIF-Aperture" : v = TagText(exifIFD, ExifTag.FNumber)
                    Case "EXIF-ISO" : v = TagText(exifIFD, ExifTag.ISOSpeedRatings)
                    Case "EXIF-Flash"
                        Dim f As String = TagText(exifIFD, ExifTag.Flash)
                        Dim fv As Integer
                        ' A numeric Flash value is turned into text; any other content is shown as
                        ' stored.
                        v = If(Integer.TryParse(f, fv), ConvertFlashToString(fv), f)
                    Case "EXIF-Focallength" : v = TagText(exifIFD, ExifTag.FocalLength)
                    Case "EXIF-Artist", "EXIF-Author" : v = TagText(page0, ExifTag.Artist)
                    Case "EXIF-Copyright" : v = TagText(page0, ExifTag.Copyright)
                    Case "EXIF-Date" : v = If(taken = Date.MinValue, "", taken.ToString(c))
                    Case "EXIF-Description" : v = TagText(page0, ExifTag.ImageDescription)
                    Case "EXIF-Text"
                        v = ""
                        If exifIFD IsNot Nothing AndAlso exifIFD.TagExists(ExifTag.UserComment) Then
                            Try
                                v = ConvertUserCommentTagToString(exifIFD.Tag(ExifTag.UserComment), "")
                            Catch ex As Exception
                            End Try
                        End If
                    ' A name ending in "Long" gives degrees, minutes and seconds, while "-Short"
                    ' gives signed decimal degrees.
                    Case "EXIF-Lat-Long", "EXIF-Lat-Short" : v = GPSText(gps, GPSTag.Latitude, GPSTag.LatitudeRef, n.EndsWith("Long"))
                    Case "EXIF-Lon-Long", "EXIF-Lon-Short" : v = GPSText(gps, GPSTag.Longitude, GPSTag.LongitudeRef, n.EndsWith("Long"))
                    Case "EXIF-Altitude" : v = TagText(gps, GPSTag.Altitude)
                    Case "BitsPerSample" : v = TagText(page0, ExifTag.BitsPerSample)
                    Case "SamplesPerPixel", "ColorChannels" : v = TagText(page0, ExifTag.SamplesPerPixel)
                    Case "ColorModel", "ColorType" : v = TagText(page0, ExifTag.PhotometricInterpretation)
                    Case "ColorDomain" : v = TagText(exifIFD, ExifTag.ColorSpace)
                    ' Date parts (strftime letters) of the picture's date.
                    Case "A", "a", "B", "b", "d", "D", "j", "J", "y", "Y", "m", "M", "k", "K", "g", "G", "s", "S", "p", "P", "R", "N"
                        ' Without a date, each date letter becomes empty rather than staying as a
                        ' variable.
                        If taken = Date.MinValue Then
                            v = ""
                        Else
                            Select Case n
                                Case "A" : v = taken.ToString("dddd", c)
                                Case "a" : v = taken.ToString("ddd", c)
                                Case "B" : v = taken.ToString("MMMM", c)
                                Case "b" : v = taken.ToString("MMM", c)
                                Case "d" : v = taken.ToString("dd", c)
                                Case "D" : v = taken.ToString("d", c)
                                ' This is the day of the year padded to three digits, so 1
                                ' February gives "032".
                                Case "j" : v = taken.DayOfYear.ToString("000")
                                Case "J" : v = taken.DayOfYear.ToString(c)
                                Case "y" : v = taken.ToString("yy", c)
                                Case "Y" : v = taken.ToString("yyyy", c)
                                Case "m" : v = taken.ToString("MM", c)
                                Case "M" : v = taken.ToString("mm", c)
                                ' A single-letter custom format needs the "%" prefix. Without it,
                                ' .NET reads "H", "h" or "s" as a standard format, or rejects it.
                                Case "k" : v = taken.ToString("%H", c)
                                Case "K" : v = taken.ToString("HH", c)
                                Case "g" : v = taken.ToString("%h", c)
                                Case "G" : v = taken.ToString("hh", c)
                                Case "s" : v = taken.ToString("%s", c)
                                Case "S" : v = taken.ToString("ss", c)
                                ' This is the culture's AM/PM designator in lower case; cultures
                                ' that have no designator give an empty string.
                                Case "p" : v = taken.ToString("tt", c).ToLower(c)
                                Case "P" : v = taken.ToString("tt", c)
                                Case "R" : v = taken.ToString("t", c)
                                Case "N" : v = taken.ToString("T", c)
                            End Select
                        End If
                End Select
                ' A value takes the place of its variable; "%" in it would start a variable for the caller's pass.
                If v IsNot Nothing Then p(i) = Nothing : vals(i) = v.Replace("%", "")
            Next
            ' The text is rebuilt from the parts. Replaced names take their value, and unknown
            ' names get their "%" signs back, so for "50% off" (parts "50" and " off") the result
            ' is "50% off" again.
            Dim sb As New System.Text.StringBuilder(p(0))
            For i As Integer = 1 To p.Length - 1
                If (i And 1) = 0 Then
                    sb.Append(p(i))
                ElseIf p(i) Is Nothing Then
                    sb.Append(vals(i))
                ElseIf i = p.Length - 1 Then
                    sb.Append("%"c).Append(p(i))
                Else
                    sb.Append("%"c).Append(p(i)).Append("%"c)
                End If
            Next
            Return sb.ToString
        End Function

        ''' <summary>
        ''' Returns the tag's value as text, or an empty string when the directory or tag is missing
        ''' or reading fails. Array values are joined with spaces, so {8, 8, 8} gives "8 8 8", and
        ''' trailing NUL characters of ASCII tags are cut off.
        ''' </summary>
        Private Shared Function TagText(ByVal d As IFD, ByVal TagNr As Integer) As String
            If d Is Nothing Then Return ""
            Try
                If Not d.TagExists(TagNr) Then Return ""
                Dim v As Object = d.Tag(TagNr).Value
                If v Is Nothing Then Return ""
                If TypeOf v Is Array AndAlso Not TypeOf v Is String Then
                    Dim l As New List(Of String)
                    For Each o As Object In CType(v, Array)
                        l.Add(If(o Is Nothing, "", o.ToString))
                    Next
                    Return String.Join(" ", l)
                End If
                Return v.ToString.TrimEnd(Chr(0)).Trim
            Catch ex As Exception
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Reads a GPS coordinate stored as degrees, minutes and seconds. Fewer than three numbers,
        ''' or a value that is not an array, falls back to the plain tag text.
        ''' </summary>
        Private Shared Function GPSText(ByVal d As IFD, ByVal TagNr As Integer, ByVal RefTagNr As Integer, ByVal LongForm As Boolean) As String
            If d Is Nothing Then Return ""
            Try
                If Not d.TagExists(TagNr) Then Return ""
                Dim v As Object = d.Tag(TagNr).Value
                Dim parts As New List(Of Double)
                If TypeOf v Is Array Then
                    For Each o As Object In CType(v, Array)
                        If TypeOf o Is Types.Bruch_UINT Then
                            parts.Add(CType(o, Types.Bruch_UINT).ToDouble)
                        ElseIf TypeOf o Is Types.Bruch Then
                            parts.Add(CType(o, Types.Bruch).ToDouble)
                        Else
                            parts.Add(System.Convert.ToDouble(o))
                        End If
                    Next
                End If
                If parts.Count < 3 Then Return TagText(d, TagNr)
                Dim reference As String = TagText(d, RefTagNr)
                If LongForm Then
                    ' The long form floors degrees and minutes: 48, 8, 15.5 with reference N gives
                    ' 48° 8' 15.5" N.
                    Return String.Format("{0}° {1}' {2:0.##}"" {3}", CInt(Math.Floor(parts(0))), CInt(Math.Floor(parts(1))), parts(2), reference)
                End If
                ' For example, 48 + 8/60 + 15.5/3600 = 48.137639. A reference of S or W makes it
                ' negative, and the invariant culture keeps the decimal point a dot.
                Dim deg As Double = parts(0) + parts(1) / 60 + parts(2) / 3600
                If reference = "S" OrElse reference = "W" Then deg = -deg
                Return deg.ToString("0.######", Globalization.CultureInfo.InvariantCulture)
            Catch ex As Exception
                Return ""
            End Try
        End Function

#End Region

    End Class

    Partial Public Class BMP
        ''' <summary>
        ''' The pixel formats a BMP file can hold as they are.
        ''' </summary>
        Public Shared Function SupportedPixelFormats() As PixelFormat()
            Return {PixelFormat.Format1bppIndexed, PixelFormat.Format4bppIndexed, PixelFormat.Format8bppIndexed,
                    PixelFormat.Format16bppRgb555, PixelFormat.Format16bppRgb565, PixelFormat.Format24bppRgb,
                    PixelFormat.Format32bppRgb, PixelFormat.Format32bppArgb}
        End Function
    End Class

    Partial Public Class PCD
        ''' <summary>
        ''' The sizes of the resolutions Base/16 ... 64Base that the file holds (Pages), turned for portrait pictures.
        ''' </summary>
        Public ReadOnly Property ImageSizes As Size()
            Get
                Dim n As Integer = Pages()
                ' At least one size is returned even when Pages reports zero.
                Dim r(Math.Max(n, 1) - 1) As Size
                ' An odd NativeOrientation marks a portrait picture, so width and height are
                ' swapped.
                Dim portrait As Boolean = (NativeOrientation And 1) = 1
                For i As Integer = 0 To r.Length - 1
                    ' Page 0 is 192×128, and each further page doubles both sides: page 1 is
                    ' 384×256, or 256×384 for a portrait picture.
                    Dim w As Integer = 192 << i, h As Integer = 128 << i
                    r(i) = If(portrait, New Size(h, w), New Size(w, h))
                Next
                Return r
            End Get
        End Property
    End Class

End Namespace
