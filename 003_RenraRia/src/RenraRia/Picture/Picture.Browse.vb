Imports System.Drawing.Imaging

Namespace RenraRia.Picture
    ''' <summary>
    ''' Members of Picture that the file view (exports, rotate, flip, thumbnails), the copy of a memory card,
    ''' the batch and the file properties call. Each hands the work on to the format's reader (SourceClass)
    ''' where the reader has it (ThumbnailCreate, ExifRotate, Flip, THMExport, Comment).
    ''' </summary>
    Partial Public Class Picture

#Region "Metadata"

        ''' <summary>
        ''' The picture holds Exif data. Full: asked of a picture loaded in full (the fast load reads the same Exif).
        ''' </summary>
        Public Function HasExif(ByVal Full As Boolean) As Boolean
            Return HasExif()
        End Function

        ''' <summary>
        ''' The Exif data through the interface all Exif holders share (Tiff, JPEGXR).
        ''' </summary>
        Public Function UNIExifObject() As UNI_Tiff
            If TypeOf _Source Is UNI_Tiff AndAlso Not TypeOf _Source Is Tiff Then Return CType(_Source, UNI_Tiff)
            Return ExifObject
        End Function

        ''' <summary>
        ''' A copy of the Exif data for another picture (ExifImport), Nothing where the picture has none.
        ''' </summary>
        Public Function ExportExif() As Tiff
            Dim t As Tiff = ExifObject
            If t Is Nothing Then Return Nothing
            Try
                Return New Tiff(t.Data(), Tiff.ID_TIFF, "EXIF")
            Catch ex As Exception
                Return t
            End Try
        End Function

        ''' <summary>
        ''' The comment of the picture of the given kind (Exif UserComment, Windows XPComment, the format's own comment).
        ''' </summary>
        Default Public Property Item(ByVal Kind As CommentType) As String
            Get
                If _Source Is Nothing Then Return String.Empty
                Try
                    Dim s As Object = _Source.Comment(Kind)
                    If s Is Nothing Then Return String.Empty
                    Return CStr(s).Trim(ChrW(13), ChrW(10))
                Catch ex As Exception
                    Return String.Empty
                End Try
            End Get
            Set(ByVal value As String)
                If _Source Is Nothing Then Exit Property
                Try
                    _Source.Comment(Kind) = value
                Catch ex As Exception
                    Me.Error.Raise(0, ex.Message, "Picture.Comment", _FileName)
                End Try
            End Set
        End Property

        ''' <summary>
        ''' The year the picture was taken (Exif DateTimeOriginal, else DateTime), else the year of the file's last change.
        ''' </summary>
        Public ReadOnly Property Year As Integer
            Get
                Dim t As Tiff = ExifObject
                If t IsNot Nothing Then
                    Try
                        Dim exif As UNI_IFD = CType(t, UNI_Tiff).ExifIFD()
                        If exif IsNot Nothing AndAlso exif.TagExists(ExifTag.DateTimeOriginal) Then
                            Dim d As Date = ConvertExifDateTimeToDate(CStr(exif.TagValue(ExifTag.DateTimeOriginal)))
                            If d > Date.MinValue Then Return d.Year
                        End If
                        Dim p0 As UNI_IFD = CType(t, UNI_Tiff).Page(0)
                        If p0 IsNot Nothing AndAlso p0.TagExists(ExifTag.DateTime) Then
                            Dim d As Date = ConvertExifDateTimeToDate(CStr(p0.TagValue(ExifTag.DateTime)))
                            If d > Date.MinValue Then Return d.Year
                        End If
                    Catch ex As Exception
                    End Try
                End If
                If Not String.IsNullOrEmpty(_FileName) AndAlso IO.File.Exists(_FileName) Then Return IO.File.GetLastWriteTime(_FileName).Year
                Return Now.Year
            End Get
        End Property

        ''' <summary>
        ''' The Exif version (ExifVersion, FlashpixVersion: 4 bytes "0230") as text ("2.30").
        ''' </summary>
        Public Shared Function Version(ByVal Value As Object) As String
            If Value Is Nothing Then Return String.Empty
            Dim b As Byte()
            If TypeOf Value Is Byte() Then
                b = CType(Value, Byte())
            ElseIf TypeOf Value Is Binary Then
                b = CType(Value, Binary).toArray()
            ElseIf TypeOf Value Is String Then
                b = System.Text.Encoding.ASCII.GetBytes(CStr(Value))
            Else
                Return CStr(Value)
            End If
            Return Tiff.VersionValue(b)
        End Function

#End Region

#Region "Thumbnails"

        ''' <summary>
        ''' A thumbnail made from the picture itself (not the stored one): the longer side 'Size' pixels (0: 160).
        ''' </summary>
        Public Function NewThumbnail(ByVal Size As Integer) As Bitmap
            Dim b As Bitmap = Bitmap(0)
            If b Is Nothing Then Return Nothing
            If Size <= 0 Then Size = 160
            Return FastResize(b, Size)
        End Function

        ''' <summary>
        ''' Writes the THM file of a (raw) picture beside it: a small JPEG with the picture's Exif data (the format's THMExport).
        ''' </summary>
        Public Function ExportTHM() As Boolean
            If _Source Is Nothing OrElse String.IsNullOrEmpty(_FileName) Then Return False
            Try
                Dim d As Binary = TryCast(_Source.THMExport(), Binary)
                If d Is Nothing OrElse d.Count = 0 Then Return False
                IO.File.WriteAllBytes(IO.Path.ChangeExtension(_FileName, ".THM"), d.toArray())
                Return True
            Catch ex As Exception
                Me.Error.Raise(0, ex.Message, "Picture.ExportTHM", _FileName)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Writes the largest JPEG picture a raw file holds (JpgFromRaw, the previews of its IFDs) beside it as .jpg
        ''' (as name_RAW.jpg where a .jpg of the same name is there already).
        ''' </summary>
        Public Function ExportRawPicture(ByVal Target As Object) As Boolean
            Dim f As String = If(TypeOf Target Is String, CStr(Target), If(Target Is Nothing, _FileName, CStr(Target.FullName)))
            Dim t As Tiff = TryCast(_Source, Tiff)
            If t Is Nothing OrElse String.IsNullOrEmpty(f) Then Return False
            Dim best As Byte() = Nothing
            Try
                For i As Integer = 0 To t.Pages() - 1
                    Dim ifd As IFD = t.Page(CUInt(i))
                    If ifd Is Nothing Then Continue For
                    If ifd.ThumbNailExists Then
                        Dim b As Byte() = ifd.ThumbNail.toArray()
                        If best Is Nothing OrElse b.Length > best.Length Then best = b
                    End If
                    Dim u As UNI_IFD = ifd
                    If u.TagExists(ExifTag.JpgFromRaw) Then
                        Dim v As Object = u.TagValue(ExifTag.JpgFromRaw)
                        Dim b As Byte() = If(TypeOf v Is Binary, CType(v, Binary).toArray(), TryCast(v, Byte()))
                        If b IsNot Nothing AndAlso (best Is Nothing OrElse b.Length > best.Length) Then best = b
                    End If
                Next
            Catch ex As Exception
                Me.Error.Raise(0, ex.Message, "Picture.ExportRawPicture", f)
            End Try
            ' Only a JPEG (SOI marker) is written.
            If best Is Nothing OrElse best.Length < 4 OrElse best(0) <> &HFF OrElse best(1) <> &HD8 Then Return False
            Dim jpg As String = IO.Path.ChangeExtension(f, ".jpg")
            If IO.File.Exists(jpg) Then jpg = IO.Path.Combine(IO.Path.GetDirectoryName(f), IO.Path.GetFileNameWithoutExtension(f) & "_RAW.jpg")
            Try
                IO.File.WriteAllBytes(jpg, best)
                Return True
            Catch ex As Exception
                Me.Error.Raise(0, ex.Message, "Picture.ExportRawPicture", jpg)
                Return False
            End Try
        End Function

#End Region

#Region "Rotate, flip"

        ''' <summary>
        ''' Turns the picture as its Exif orientation says and sets the orientation to normal (the format's ExifRotate).
        ''' </summary>
        Public Function ExifRotate(Optional ByRef Title As String = "") As Boolean
            If _Source Is Nothing Then Return False
            Try
                Return CBool(_Source.ExifRotate())
            Catch ex As Exception
                Me.Error.Raise(0, ex.Message, "Picture.ExifRotate", _FileName)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Mirrors the picture (the format's Flip: lossless for JPEG).
        ''' </summary>
        Public Function Flip(ByVal Direction As RenraRia.Picture.Flip, Optional ByRef Title As String = "") As Boolean
            If _Source Is Nothing Then Return False
            Try
                Return CBool(_Source.Flip(Direction))
            Catch ex As Exception
                Me.Error.Raise(0, ex.Message, "Picture.Flip", _FileName)
                Return False
            End Try
        End Function

#End Region

#Region "Metadata files"

        ''' <summary>
        ''' Extensions of the files the metadata is exported to beside the picture (ExportMetaToFile) and imported from
        ''' (ImportMetaFromFile): the Exif data as a TIFF structure, the IPTC records as stored, the XMP packet.
        ''' </summary>
        Public Const MetaFileExif As String = ".exif"
        Public Const MetaFileIPTC As String = ".iptc"
        Public Const MetaFileXMP As String = ".xmp"

        Protected Function MetaFileName(ByVal Extension As String) As String
            Return IO.Path.Combine(IO.Path.GetDirectoryName(_FileName), IO.Path.GetFileNameWithoutExtension(_FileName) & Extension)
        End Function

        ''' <summary>
        ''' Writes the picture's Exif, IPTC and XMP data to files beside it; True where any was written.
        ''' </summary>
        Public Function ExportMetaToFile() As Boolean
            If String.IsNullOrEmpty(_FileName) Then Return False
            Dim written As Boolean = False
            Try
                Dim t As Tiff = ExifObject
                If t IsNot Nothing Then
                    Dim d As Binary = t.Data()
                    If d IsNot Nothing AndAlso d.Count > 0 Then IO.File.WriteAllBytes(MetaFileName(MetaFileExif), d.toArray()) : written = True
                End If
                If HasIPTC() Then
                    Dim d As Binary = IPTCObject
                    If d IsNot Nothing AndAlso d.Count > 0 Then IO.File.WriteAllBytes(MetaFileName(MetaFileIPTC), d.toArray()) : written = True
                End If
                ' An XMP side car that is there already stays as it is.
                If Not HasXMPSideCar() Then
                    Dim d As Binary = XMPDataEx
                    If d IsNot Nothing AndAlso d.Count > 0 Then IO.File.WriteAllBytes(MetaFileName(MetaFileXMP), d.toArray()) : written = True
                End If
            Catch ex As Exception
                Me.Error.Raise(0, ex.Message, "Picture.ExportMetaToFile", _FileName)
            End Try
            Return written
        End Function

        ''' <summary>
        ''' Takes the metadata from the files ExportMetaToFile writes into the picture (to be saved by the caller);
        ''' True where any was taken. DeleteFiles: the files are deleted after.
        ''' </summary>
        Public Function ImportMetaFromFile(ByVal DeleteFiles As Boolean) As Boolean
            If String.IsNullOrEmpty(_FileName) OrElse _Source Is Nothing Then Return False
            Dim taken As Boolean = False
            Try
                Dim f As String = MetaFileName(MetaFileExif)
                If IO.File.Exists(f) Then
                    Dim t As New Tiff(IO.File.ReadAllBytes(f), Tiff.ID_TIFF, "EXIF")
                    If ExifImport(t) Then taken = True
                    If DeleteFiles Then IO.File.Delete(f)
                End If
                f = MetaFileName(MetaFileIPTC)
                If IO.File.Exists(f) Then
                    IPTCObject = New Binary(IO.File.ReadAllBytes(f), Nothing, String.Empty, BinaryCharSet.Default, -1)
                    taken = True
                    If DeleteFiles Then IO.File.Delete(f)
                End If
                f = MetaFileName(MetaFileXMP)
                If IO.File.Exists(f) AndAlso IsFileTypeMetaWriteable(_Type) Then
                    XMPDocument = New XMP.Document(New Binary(IO.File.ReadAllBytes(f), Nothing, String.Empty, BinaryCharSet.UTF8, -1))
                    taken = True
                    If DeleteFiles Then IO.File.Delete(f)
                End If
            Catch ex As Exception
                Me.Error.Raise(0, ex.Message, "Picture.ImportMetaFromFile", _FileName)
            End Try
            Return taken
        End Function

#End Region

#Region "Local Language Resources"

        ''' <summary>
        ''' Texts of the Exif values the file properties show (MeteringMode, LightSource).
        ''' </summary>
        Public Enum ResourceIndex As Integer
            MeteringModeUnknown
            MeteringModeAverage
            MeteringModeCenterWeightedAverage
            MeteringModeSpot
            MeteringModeMultiSpot
            MeteringModePattern
            MeteringModePartial
            MeteringModeOther
            LightSourceUnknown
            LightSourceDaylight
            LightSourceFluorescent
            LightSourceTungsten
            LightSourceFlashLight
            LightSourceSunny
            LightSourceCloudy
            LightSourceShade
            LightSourceDaylightFluorescent
            LightSourceWarmLightFluorescent
            LightSourceColdLightFluorescent
            LightSourceWhiteLightFluorescent
            LightSourceStandardLightA
            LightSourceStandardLightB
            LightSourceStandardLightC
            LightSourceD55
            LightSourceD65
            LightSourceD75
            LightSourceD50
            LightSourceISOStudioTungsten
            LightSourceOther
        End Enum

        Public Shared Function GetLocalResources(ByVal LocalCulture As String, ByRef LocalCultureName As String) As String()
            Select Case Left(If(LocalCulture, ""), 2)
                Case "de"
                    LocalCultureName = "de"
                    Return New String() {
                        "Unbekannt", "Durchschnitt", "Mittenbetont", "Spot", "Mehrfeld-Spot", "Muster", "Teilbereich", "Andere",
                        "Unbekannt", "Tageslicht", "Leuchtstofflampe", "Glühlampe", "Blitz", "Sonnig", "Bewölkt", "Schatten",
                        "Tageslicht-Leuchtstofflampe", "Warmweiße Leuchtstofflampe", "Kaltweiße Leuchtstofflampe", "Weiße Leuchtstofflampe",
                        "Normlicht A", "Normlicht B", "Normlicht C", "D55", "D65", "D75", "D50", "ISO-Studio-Glühlampe", "Andere Lichtquelle"
                    }
                Case Else
                    LocalCultureName = "en"
                    Return New String() {
                        "Unknown", "Average", "Center weighted average", "Spot", "Multi spot", "Pattern", "Partial", "Other",
                        "Unknown", "Daylight", "Fluorescent", "Tungsten", "Flash", "Fine weather", "Cloudy weather", "Shade",
                        "Daylight fluorescent", "Day white fluorescent", "Cool white fluorescent", "White fluorescent",
                        "Standard light A", "Standard light B", "Standard light C", "D55", "D65", "D75", "D50", "ISO studio tungsten", "Other light source"
                    }
            End Select
        End Function

        Private Shared _Resources As String()

        ''' <summary>
        ''' The text of a value in the program's language (the language file's section of this class overrules the built-in texts).
        ''' </summary>
        Public Shared Function ResourceString(ByVal Index As ResourceIndex) As String
            If _Resources Is Nothing Then
                Dim culture As String = My.Application.Culture.Name
                Try
                    Dim lr As Localization.LanguageResourceBase = Localization.LocalizationBase.LanguageResource
                    If lr IsNot Nothing Then
                        Dim section As INI.Section = lr.LoadResourceDataSection(culture, GetType(Picture).FullName)
                        If section IsNot Nothing Then _Resources = Localization.LanguageResourceBase.LoadLocalizationFromSection(section, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(culture, Nothing))
                    End If
                Catch ex As Exception
                End Try
                If _Resources Is Nothing Then _Resources = GetLocalResources(culture, Nothing)
            End If
            Return _Resources(CInt(Index))
        End Function

#End Region

    End Class
End Namespace
