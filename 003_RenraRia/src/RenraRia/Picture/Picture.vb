Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Xml

Namespace RenraRia.Picture
    ''' <summary>
    ''' One picture of any supported format. It finds the format from the file's first bytes, holds the format's
    ''' reader (SourceClass: JPEG, Tiff, PNG, BMP, ...) and hands the image and its metadata (Exif, IPTC, XMP, ICC)
    ''' on to it. Formats without a reader of their own (GIF) are held as a bitmap.
    ''' </summary>
    Public Class Picture
        Implements IDisposable

#Region "Enums"

        ''' <summary>
        ''' How the two pictures of a stereo pair are put side by side.
        ''' </summary>
        <Flags()>
        Public Enum StereoViewType
            ''' <summary>
            ''' The values are single bits, so a caller can combine them, e.g. HalfSize Or
            ''' Separation = 24. Create3DPicture tests SecondImageLeftEye, SplitVertical, HalfSize
            ''' and Separation with And. Unknown (0) sets none of them, which gives a full-size
            ''' left-right picture with no gap.
            ''' </summary>
            Unknown = 0
            FirstImageLeftEye = 1
            SecondImageLeftEye = 2
            SplitVertical = 4
            HalfSize = 8
            Separation = 16
        End Enum

        ''' <summary>
        ''' Character code of an Exif UserComment (the first 8 bytes of the tag).
        ''' </summary>
        Public Enum UserCommentType
            ''' <summary>
            ''' The order matters: ConvertStringToUserCommentTag turns the value into an index of
            ''' _UCHeader with CInt. ASCII, JIS, Unicode and Undefined must therefore stay 0 to 3,
            ''' in the same order as the four headers there.
            ''' </summary>
            ASCII
            JIS
            Unicode
            Undefined
        End Enum

#End Region

#Region "Fields"

        ''' <summary>
        ''' Because this is typed Object, members such as Orientation, XMPData, Data or Rotate are
        ''' reached by late binding. A reader without such a member throws MissingMemberException at
        ''' run time, and several properties below catch it and return a neutral result.
        ''' </summary>
        Protected _Source As Object = Nothing
        ''' <summary>
        ''' This holds a GDI+ image for formats without a reader of their own, or caches what the
        ''' Bitmap property decoded. Once it is set, Bitmap returns this same instance for every
        ''' page.
        ''' </summary>
        Protected _Bitmap As Bitmap = Nothing
        ''' <summary>
        ''' The bytes are kept after the reader is built so that the Bitmap property can fall back
        ''' to decoding them with GDI+ when the reader yields no image.
        ''' </summary>
        Protected _Data As Byte() = Nothing                 ' the bytes the picture was read from
        ''' <summary>
        ''' Type.Nothing means the header matched no known signature. Load sets IOError when the
        ''' file is missing or reading it throws, and in both cases no reader is created.
        ''' </summary>
        Protected _Type As Type = Type.Nothing
        Protected _FileName As String = String.Empty
        ''' <summary>
        ''' This is the object given to the first constructor, unchanged. When it is not a String,
        ''' its FullName supplies _FileName.
        ''' </summary>
        Protected _File As Object = Nothing
        Protected _Disposed As Boolean = False
        ''' <summary>
        ''' Load, Bitmap, Save and Rotate report failures into this container instead of throwing.
        ''' The second constructor adds a caller's container to it.
        ''' </summary>
        Public [Error] As New ErrorContainer("Picture")

        ''' <summary>
        ''' Write Exif text tags as UTF-8 (Exif 3) in every picture loaded from now on.
        ''' </summary>
        Public Shared UseGlobalEXIF3UTFTagTypes As Boolean = False

        ''' <summary>
        ''' All entries are lowercase with a leading dot, because ExtensionOf lowercases the
        ''' extension and Array.IndexOf compares exactly. An entry written in upper case would never
        ''' match. The three lists below follow the same form.
        ''' </summary>
        Protected Shared ReadOnly _Extensions As String() = {".jpg", ".jpeg", ".jpe", ".jfif", ".mpo", ".jps", ".tif", ".tiff", ".png", ".pns", ".bmp", ".dib", ".gif",
                                                            ".webp", ".jxr", ".wdp", ".hdp", ".pcx", ".ppm", ".pcd", ".crw", ".cr2", ".cr3", ".nef", ".nrw", ".orf", ".pef",
                                                            ".arw", ".srf", ".sr2", ".erf", ".dng", ".raf", ".kdc", ".mrw", ".rw2", ".srw", ".mef", ".3fr", ".fff", ".mos", ".dcr"}
        ''' <summary>
        ''' IsFileRaw, and through it IsFileRestrictedWritable, decides by this list alone, not by
        ''' the file's content.
        ''' </summary>
        Protected Shared ReadOnly _RawExtensions As String() = {".crw", ".cr2", ".cr3", ".nef", ".nrw", ".orf", ".pef", ".arw", ".srf", ".sr2", ".erf", ".dng",
                                                               ".raf", ".kdc", ".mrw", ".rw2", ".srw", ".mef", ".3fr", ".fff", ".mos", ".dcr"}
        ''' <summary>
        ''' IsFileTypeMetaWriteable(String) uses this list. SaveWithXMP instead decides by ImageType
        ''' through the Type overload.
        ''' </summary>
        Protected Shared ReadOnly _MetaWriteableExtensions As String() = {".jpg", ".jpeg", ".jpe", ".jfif", ".mpo", ".jps", ".tif", ".tiff", ".png", ".pns", ".webp", ".jxr", ".wdp", ".hdp"}
        Protected Shared ReadOnly _WriteableExtensions As String() = {".jpg", ".jpeg", ".jpe", ".jfif", ".mpo", ".jps", ".tif", ".tiff", ".png", ".pns", ".bmp", ".webp", ".jxr", ".wdp", ".hdp", ".pcx"}

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Loads a picture file (a path or a file object with FullName).
        ''' </summary>
        ''' <param name="File">Path or file object</param>
        ''' <param name="Fast">Only the metadata is needed: the image itself is not decoded until asked for.</param>
        ''' <param name="Exclusive">The file is opened for a change of itself (rotate, flip, save).</param>
        Public Sub New(ByVal File As Object, Optional ByVal Fast As Boolean = False, Optional ByVal Exclusive As Boolean = False)
            ' _FileName must be set before Load, because Load finds the file only through that
            ' field.
            _File = File
            _Exclusive = Exclusive
            ' A file object that is not a string is read late-bound, so it must expose FullName.
            ' Nothing leaves _FileName empty, and Load then marks the picture IOError.
            If TypeOf File Is String Then _FileName = CStr(File) Else If File IsNot Nothing Then _FileName = CStr(File.FullName)
            Load(Fast)
        End Sub

        ''' <summary>
        ''' Wraps a format reader made by the program (or a bitmap), e.g. the result of a conversion.
        ''' </summary>
        Public Sub New(ByVal Source As Object, ByVal ImageType As Type, Optional ByVal Err As ErrorContainer = Nothing)
            ' An explicit ImageType wins. The type is read from the header only when the caller
            ' passes Type.Nothing, so a caller can force, for example, JPS on JPEG bytes.
            _Type = ImageType
            ' A bitmap is taken as it is, with no reader, so ExifObject, IPTCObject and the other
            ' metadata members return Nothing for it.
            If TypeOf Source Is Bitmap Then
                _Bitmap = CType(Source, Bitmap)
            ElseIf TypeOf Source Is Stream OrElse TypeOf Source Is Byte() OrElse TypeOf Source Is Binary Then
                ' ToBytes copies a stream from its current position to its end.
                Dim Data As Byte() = ToBytes(Source)
                If _Type = Type.Nothing Then _Type = GetTypeFromID(Data, False)
                _Data = Data
                _Source = CreateSource(Data, _Type)
                ' When CreateSource has no reader for the type (GIF, unknown), GDI+ decodes the
                ' bytes. LoadBitmap returns Nothing on failure, which leaves both _Source and
                ' _Bitmap empty.
                If _Source Is Nothing Then _Bitmap = LoadBitmap(Data)
            Else
                ' Any other object is taken as a ready reader (JPEG, PNG and so on) and is used
                ' late-bound from then on.
                _Source = Source
            End If
            If Err IsNot Nothing Then Me.Error.Add(Err)
        End Sub

        ''' <summary>
        ''' A byte array is returned as it is, and a Binary is copied out with toArray. Anything
        ''' else is cast to Stream, so other types throw InvalidCastException.
        ''' </summary>
        Protected Shared Function ToBytes(ByVal Source As Object) As Byte()
            If TypeOf Source Is Byte() Then Return CType(Source, Byte())
            If TypeOf Source Is Binary Then Return CType(Source, Binary).toArray()
            Using m As New MemoryStream
                CType(Source, Stream).CopyTo(m)
                Return m.ToArray()
            End Using
        End Function

        Protected Sub Load(ByVal Fast As Boolean)
            ' A missing file leaves _Data and _Source empty. The picture still exists, with
            ' ImageType IOError.
            If String.IsNullOrEmpty(_FileName) OrElse Not IO.File.Exists(_FileName) Then
                _Type = Type.IOError
                Exit Sub
            End If
            Try
                ' The whole file is read into memory, so the file is not kept open. The reader and
                ' the GDI+ fallback then work on the same bytes.
                Dim Data As Byte() = IO.File.ReadAllBytes(_FileName)
                _Type = GetTypeFromID(Data, False)
                ' The extension only refines a type the header has already proved. A file named
                ' .mpo whose bytes are PNG stays PNG, and a JPEG named .mpo becomes MPO.
                Select Case IO.Path.GetExtension(_FileName).ToLowerInvariant
                    Case ".mpo" : If _Type = Type.JPEG Then _Type = Type.MPO
                    Case ".jps" : If _Type = Type.JPEG Then _Type = Type.JPS
                    Case ".pns" : If _Type = Type.PNG Then _Type = Type.PNS
                End Select
                _Data = Data
                _Source = CreateSource(Data, _Type)
                ' Content with no known signature is not passed to GDI+, so such a picture keeps
                ' Type.Nothing with no image at all.
                If _Source Is Nothing AndAlso _Type <> Type.Nothing Then _Bitmap = LoadBitmap(Data)
            Catch ex As Exception
                ' The exception is recorded, not rethrown, so a constructor call on an unreadable
                ' file still returns an object.
                Me.Error.Raise(0, ex.Message, "Picture.Load", _FileName)
                _Type = Type.IOError
            End Try
        End Sub

        ''' <summary>
        ''' The reader of a format, or Nothing where GDI+ reads the picture.
        ''' </summary>
        Protected Shared Function CreateSource(ByVal Data As Byte(), ByVal ImageType As Type) As Object
            ' The FAST variants get the same reader as their full type.
            Select Case ImageType
                Case Type.JPEG, Type.MPO, Type.JPS, Type.FASTJPEG, Type.FASTMPO, Type.FASTJPS
                    Return New JPEG(Data)
                Case Type.PNG, Type.PNS, Type.FASTPNG, Type.FASTPNS
                    Return New PNG(Data)
                Case Type.BMP, Type.FASTBMP
                    Return New BMP(Data)
                Case Type.TIFF, Type.FASTTIFF
                    Return New Tiff(Data)
                Case Type.WEBP
                    Return New WebP(Data)
                Case Type.PPM
                    Return New PPM(Data)
                ' GIF gets no reader, so Load and the second constructor fall back to GDI+ through
                ' LoadBitmap.
                Case Type.[Nothing], Type.IOError, Type.GIF
                    Return Nothing
                ' Types not listed above reach this branch, such as JPEGXR, FASTWEBP or PCX.
                ' Unless IsRawType accepts them, they get no reader and GDI+ decodes the picture.
                Case Else
                    ' Raw types are opened as TIFF structures: the Tiff reader gets the TIFF ID
                    ' and the enum name of the raw type.
                    If IsRawType(ImageType) Then Return New Tiff(Data, Tiff.ID_TIFF, ImageType.ToString)
                    Return Nothing
            End Select
        End Function

        Protected Shared Function IsRawType(ByVal PictureType As Type) As Boolean
            Select Case PictureType
                ' CR3 and RAF, which GetTypeFromID can return, are not in this list, so
                ' CreateSource gives them no reader.
                Case Type.ORF, Type.CR2, Type.NEF, Type.PEF, Type.ARW, Type.ERF, Type.DNG, Type.NRW, Type.SR2, Type.KDC, Type.MRW,
                     Type.PANALEICA, Type.SRW, Type.MEF, Type._3FR, Type.FFF, Type.MOS, Type.DCR, Type.SRF, Type.RAW
                    Return True
            End Select
            Return False
        End Function

        ''' <summary>
        ''' New Bitmap(i) copies the pixels, so the result stays usable after the stream and the
        ''' source image are disposed. GDI+ needs the stream open for the lifetime of an image made
        ''' by Image.FromStream. Any failure yields Nothing.
        ''' </summary>
        Protected Shared Function LoadBitmap(ByVal Data As Byte()) As Bitmap
            Try
                Using m As New MemoryStream(Data)
                    Using i As Image = Image.FromStream(m)
                        Dim b As New Bitmap(i)
                        ' A picture without a resolution (GIF under Mono) gets the screen's 96 dpi.
                        If b.HorizontalResolution <= 0 OrElse b.VerticalResolution <= 0 Then b.SetResolution(96, 96)
                        Return b
                    End Using
                End Using
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

#End Region

#Region "Properties"

        ''' <summary>
        ''' The reader of the picture's format (JPEG, Tiff, PNG, BMP, ...), Nothing where GDI+ holds the picture.
        ''' </summary>
        Public ReadOnly Property SourceClass As Object
            Get
                Return _Source
            End Get
        End Property

        Public ReadOnly Property ImageType As Type
            Get
                Return _Type
            End Get
        End Property

        ''' <summary>
        ''' Setting the name does not reload the picture. It only changes where Save(Nothing) writes
        ''' and where XMPSideCarFileName points.
        ''' </summary>
        Public Property FileName As String
            Get
                Return _FileName
            End Get
            Set(ByVal value As String)
                _FileName = value
            End Set
        End Property

        Public ReadOnly Property FileInfo As Object
            Get
                Return _File
            End Get
        End Property

        ''' <summary>
        ''' The image of a page. Formats whose reader decodes no image (TIFF, raw) are decoded by GDI+.
        ''' </summary>
        Public ReadOnly Property Bitmap(Optional ByVal Page As Integer = 0) As Bitmap
            Get
                ' Once cached, the same instance is returned for every Page and to every caller.
                If _Bitmap IsNot Nothing Then Return _Bitmap
                If _Source Is Nothing Then Return Nothing
                ' Tiff readers (TIFF and raw) decode no image themselves. The bytes their Data()
                ' returns are decoded by GDI+ and cached in _Bitmap.
                If TypeOf _Source Is Tiff OrElse TypeOf _Source Is TiffContainer Then
                    Try
                        _Bitmap = LoadBitmap(CType(_Source.Data(), Binary).toArray())
                    Catch ex As Exception
                        Me.Error.Raise(0, ex.Message, "Picture.Bitmap", _FileName)
                    End Try
                    ' The original file bytes are tried when Data() throws or GDI+ cannot decode
                    ' what it returned.
                    If _Bitmap Is Nothing AndAlso _Data IsNot Nothing Then _Bitmap = LoadBitmap(_Data)
                    Return _Bitmap
                End If
                Dim b As Bitmap = Nothing
                Try
                    ' Only JPEGXR readers take the page number. Other readers return their single
                    ' picture, and Page is ignored.
                    If TypeOf _Source Is JPEGXR Then
                        b = CType(_Source.Picture(Page), Bitmap)
                    Else
                        ' This result is not stored in _Bitmap, so each call asks the reader
                        ' again.
                        b = CType(_Source.Picture, Bitmap)
                    End If
                Catch ex As Exception
                    Me.Error.Raise(0, ex.Message, "Picture.Bitmap", _FileName)
                End Try
                ' Where the format's reader gives no image (e.g. a WPF decoder that Mono lacks), GDI+ decodes the bytes.
                If b Is Nothing AndAlso _Data IsNot Nothing Then
                    ' The fallback is cached, so later calls return it at once.
                    _Bitmap = LoadBitmap(_Data)
                    b = _Bitmap
                End If
                Return b
            End Get
        End Property

        Public ReadOnly Property Image As Image
            Get
                ' Image always gives page 0.
                Return Bitmap(0)
            End Get
        End Property

        Public ReadOnly Property Width As Integer
            Get
                ' The size read from the metadata avoids decoding the image. A value of 0 or less,
                ' or an exception, falls back to Bitmap(0), which can decode and cache the full
                ' image. The result is 0 when there is no image at all.
                If _Source IsNot Nothing AndAlso TypeOf _Source Is MetaPicture Then
                    Try
                        Dim v As Integer = CType(_Source, MetaPicture).Width
                        If v > 0 Then Return v
                    Catch ex As Exception
                    End Try
                End If
                Dim b As Bitmap = Bitmap(0)
                Return If(b Is Nothing, 0, b.Width)
            End Get
        End Property

        Public ReadOnly Property Height As Integer
            Get
                ' The same order as Width: metadata first, then the decoded image, then 0.
                If _Source IsNot Nothing AndAlso TypeOf _Source Is MetaPicture Then
                    Try
                        Dim v As Integer = CType(_Source, MetaPicture).Height
                        If v > 0 Then Return v
                    Catch ex As Exception
                    End Try
                End If
                Dim b As Bitmap = Bitmap(0)
                Return If(b Is Nothing, 0, b.Height)
            End Get
        End Property

        Public Property DPI As DPI
            Get
                ' For a bitmap only the horizontal resolution is used, rounded by CInt (71.6
                ' becomes 72). Without a reader or a bitmap the result is Nothing.
                If _Source IsNot Nothing AndAlso TypeOf _Source Is MetaPicture Then Return CType(_Source, MetaPicture).DPI
                If _Bitmap IsNot Nothing Then Return New DPI(CInt(_Bitmap.HorizontalResolution), DPIUnit.DPI)
                Return Nothing
            End Get
            Set(value As DPI)
                ' Setting DPI has an effect only on a MetaPicture reader. For a bitmap or another
                ' reader the value is dropped.
                If _Source IsNot Nothing AndAlso TypeOf _Source Is MetaPicture Then CType(_Source, MetaPicture).DPI = value
            End Set
        End Property

        Public Property Orientation As TiffOrientation
            Get
                If _Source Is Nothing Then Return TiffOrientation.Unknown
                Try
                    ' Only MissingMemberException is caught, for a reader without Orientation.
                    ' Other exceptions reach the caller.
                    Return CType(_Source.Orientation, TiffOrientation)
                Catch ex As MissingMemberException
                    Return TiffOrientation.Unknown
                End Try
            End Get
            Set(value As TiffOrientation)
                If _Source IsNot Nothing Then _Source.Orientation = value
            End Set
        End Property

        Public Property UseICCProfile As Boolean
            Get
                If _Source Is Nothing Then Return False
                Try
                    ' A reader without UseICCProfile reads as False, and the setter below ignores
                    ' it.
                    Return CBool(_Source.UseICCProfile)
                Catch ex As MissingMemberException
                    Return False
                End Try
            End Get
            Set(value As Boolean)
                If _Source Is Nothing Then Exit Property
                Try
                    _Source.UseICCProfile = value
                Catch ex As MissingMemberException
                End Try
            End Set
        End Property

        ''' <summary>
        ''' The picture is a stereo pair (MPO, JPS, PNS, SSI).
        ''' </summary>
        Public ReadOnly Property Is3D As Boolean
            Get
                ' The type decides first. A JPEG that was loaded from a plain .jpg but holds an
                ' MPO index still counts as 3D through IsMPO.
                Select Case _Type
                    Case Type.MPO, Type.JPS, Type.PNS, Type.SSI
                        Return True
                End Select
                If TypeOf _Source Is JPEG Then Return CType(_Source, JPEG).IsMPO
                Return False
            End Get
        End Property

        ''' <summary>
        ''' The Exif data (as a Tiff), Nothing where the picture has none.
        ''' </summary>
        Public ReadOnly Property ExifObject As Tiff
            Get
                ' A Tiff reader (TIFF and raw files) is itself the Exif container, so it is
                ' returned directly.
                If _Source Is Nothing Then Return Nothing
                If TypeOf _Source Is Tiff Then Return CType(_Source, Tiff)
                ' HasExif is checked first so that a MetaPicture without Exif is never asked for
                ' its Exif object.
                If TypeOf _Source Is MetaPicture AndAlso Not CType(_Source, MetaPicture).HasExif Then Return Nothing
                Try
                    ' TryCast gives Nothing when the reader returns something that is not a Tiff.
                    Return TryCast(_Source.ExifObject, Tiff)
                Catch ex As MissingMemberException
                    Return Nothing
                End Try
            End Get
        End Property

        Public Function ExifImport(ByVal Exif As Tiff) As Boolean
            ' Without a reader, for example a GIF held as a bitmap, nothing is imported.
            If _Source Is Nothing Then Return False
            Return CBool(_Source.ExifImport(Exif))
        End Function

        Public Function HasExif() As Boolean
            ' False for any source that is not a MetaPicture, including pictures held only as a
            ' bitmap.
            Return TypeOf _Source Is MetaPicture AndAlso CType(_Source, MetaPicture).HasExif
        End Function

        ''' <summary>
        ''' The IPTC-IIM records as they are stored.
        ''' </summary>
        Public Property IPTCObject As Binary
            Get
                ' Readers that are not a MetaPicture give Nothing, and the setter ignores them.
                If TypeOf _Source Is MetaPicture Then Return CType(_Source, MetaPicture).IPTCData
                Return Nothing
            End Get
            Set(value As Binary)
                If TypeOf _Source Is MetaPicture Then CType(_Source, MetaPicture).IPTCData = value
            End Set
        End Property

        Public Function HasIPTC() As Boolean
            Return TypeOf _Source Is MetaPicture AndAlso CType(_Source, MetaPicture).HasIPTC
        End Function

        ''' <summary>
        ''' The ICC profile as it is stored.
        ''' </summary>
        Public Property ICCObject As Binary
            Get
                If _Source Is Nothing Then Return Nothing
                Try
                    Return TryCast(_Source.ICCData, Binary)
                Catch ex As MissingMemberException
                    Return Nothing
                End Try
            End Get
            Set(value As Binary)
                If _Source IsNot Nothing Then _Source.ICCData = value
            End Set
        End Property

        Public Function HasICC() As Boolean
            Dim icc As Binary = ICCObject
            ' A stored profile of zero bytes counts as no profile.
            Return icc IsNot Nothing AndAlso icc.Count > 0
        End Function

        ''' <summary>
        ''' The XMP packet of the picture, or of its side car file where the picture holds none.
        ''' </summary>
        Public ReadOnly Property XMPDataEx As Binary
            Get
                Dim x As Binary = Nothing
                If _Source IsNot Nothing Then
                    Try
                        Dim v As Object = _Source.XMPData
                        ' A reader may return XMP as a String, which is converted to a UTF-8
                        ' Binary, or as a Binary. An empty string counts as none.
                        If TypeOf v Is String Then
                            If Not String.IsNullOrEmpty(CStr(v)) Then x = New Binary(System.Text.Encoding.UTF8.GetBytes(CStr(v)), Nothing, String.Empty, BinaryCharSet.UTF8, -1)
                        Else
                            x = TryCast(v, Binary)
                        End If
                    Catch ex As MissingMemberException
                    End Try
                End If
                ' The side car is read only when the picture holds no XMP or an empty packet, so
                ' embedded XMP takes precedence. The file is read again on every call.
                If (x Is Nothing OrElse x.Count = 0) AndAlso HasXMPSideCar() Then
                    x = New Binary(IO.File.ReadAllBytes(XMPSideCarFileName), Nothing, String.Empty, BinaryCharSet.UTF8, -1)
                End If
                Return x
            End Get
        End Property

        Public Function HasXMP() As Boolean
            ' Embedded XMP is checked only on a MetaPicture. In every other case the answer
            ' depends on the side car alone.
            If TypeOf _Source Is MetaPicture AndAlso CType(_Source, MetaPicture).HasXMP Then Return True
            Return HasXMPSideCar()
        End Function

        ''' <summary>
        ''' The side car file (same name, extension .xmp) beside the picture.
        ''' </summary>
        Public ReadOnly Property XMPSideCarFileName As String
            Get
                ' Without a file name the result is empty, so HasXMPSideCar returns False instead
                ' of probing a relative path.
                If String.IsNullOrEmpty(_FileName) Then Return String.Empty
                ' ChangeExtension replaces only the last extension, so a.jpg becomes a.xmp.
                Return IO.Path.ChangeExtension(_FileName, ".xmp")
            End Get
        End Property

        Public Function HasXMPSideCar() As Boolean
            Dim f As String = XMPSideCarFileName
            Return Not String.IsNullOrEmpty(f) AndAlso IO.File.Exists(f)
        End Function

        ''' <summary>
        ''' The XMP packet as a document, Nothing where the picture has none.
        ''' </summary>
        Public Property XMPDocument As XMP.Document
            Get
                ' Each get builds a new document. Changes to it reach the picture only when the
                ' document is assigned back through the setter.
                Dim x As Binary = XMPDataEx
                If x Is Nothing OrElse x.Count = 0 Then Return Nothing
                Return New XMP.Document(x)
            End Get
            Set(ByVal value As XMP.Document)
                ' The packet goes into the picture where its format holds XMP.
                If _Source Is Nothing Then Exit Property
                ' Assigning Nothing writes an empty packet instead of leaving the old one in
                ' place.
                Dim packet As String = If(value Is Nothing, String.Empty, value.BuildXMP())
                ' The PNG reader's XMPData takes a String. Other readers take a UTF-8 Binary
                ' labelled "XMP", set late-bound.
                If TypeOf _Source Is PNG Then
                    CType(_Source, PNG).XMPData = packet
                Else
                    _Source.XMPData = New Binary(System.Text.Encoding.UTF8.GetBytes(packet), Nothing, "XMP", BinaryCharSet.UTF8, -1)
                End If
            End Set
        End Property

        ''' <summary>
        ''' The thumbnail stored in the picture (Exif), Nothing where it holds none.
        ''' </summary>
        Public Function Thumbnail() As Bitmap
            If _Source Is Nothing Then Return Nothing
            Try
                If TypeOf _Source Is JPEG Then
                    Dim t As Tiff = CType(_Source, JPEG).ExifObject
                    ' A JPEG keeps its thumbnail in the second page of the Exif data, so at least
                    ' two pages and ThumbNailExists are required.
                    If t Is Nothing OrElse t.Pages < 2 OrElse Not t.Page(1).ThumbNailExists Then Return Nothing
                    ' The bitmap is copied inside the Using blocks so that it stays valid after
                    ' the stream is closed.
                    Using m As New MemoryStream(t.Page(1).ThumbNail.toArray)
                        Using i As Image = Image.FromStream(m)
                            Return New Bitmap(i)
                        End Using
                    End Using
                End If
                ' Other readers are asked late-bound. Any exception, including a missing Thumbnail
                ' member, gives Nothing.
                Return CType(_Source.Thumbnail, Bitmap)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' The thumbnail stored in the picture or, where it holds none, the picture scaled into 'Size'.
        ''' </summary>
        Public Function GetThumbnail(ByVal Size As Size) As Bitmap
            ' The stored thumbnail is preferred. Without one the full image is decoded. FastResize
            ' always returns a new bitmap, e.g. a 160x120 thumbnail fitted into 100x100 becomes
            ' 100x75.
            Dim t As Bitmap = Thumbnail()
            If t Is Nothing Then t = Bitmap(0)
            If t Is Nothing Then Return Nothing
            Return FastResize(t, Size)
        End Function

        ''' <summary>
        ''' The two pictures of a stereo pair.
        ''' </summary>
        Public Sub Get3DSingleImages(ByRef LeftImage As Bitmap, ByRef RightImage As Bitmap, ByVal Width As Integer, ByVal Height As Integer, ByVal TargetType As Type, ByVal Quality As Integer)
            ' TargetType and Quality do not affect the result below. Only Width and Height change
            ' the two images.
            Dim b As Bitmap = Bitmap(0)
            RightImage = Nothing
            Select Case _Type
                Case Type.JPS, Type.PNS, Type.SSI
                    ' A 3840-pixel-wide picture gives two halves of 1920. With an odd width such
                    ' as 3841, the last column is dropped.
                    Dim w As Integer = b.Width \ 2
                    ' JPS and PNS store the right eye's picture first (cross view).
                    RightImage = b.Clone(New Rectangle(0, 0, w, b.Height), b.PixelFormat)
                    LeftImage = b.Clone(New Rectangle(w, 0, w, b.Height), b.PixelFormat)
                Case Else
                    ' LeftImage is the same instance that Bitmap(0) returns, possibly the cached
                    ' _Bitmap, unless it is scaled below.
                    LeftImage = b
                    If TypeOf _Source Is JPEG AndAlso CType(_Source, JPEG).IsMPO Then
                        ' The second MPO page is the right eye. Without one, RightImage stays
                        ' Nothing.
                        Dim second As JPEG = CType(_Source, JPEG).Page(1)
                        If second IsNot Nothing Then RightImage = second.Picture
                    End If
            End Select
            ' Both sizes must be positive. HQScale stretches to exactly that size without keeping
            ' the aspect ratio, and returns the image itself when the size already matches.
            If Width > 0 AndAlso Height > 0 Then
                LeftImage = HQScale(LeftImage, New Size(Width, Height), True, InterpolationMode.HighQualityBicubic)
                If RightImage IsNot Nothing Then RightImage = HQScale(RightImage, New Size(Width, Height), True, InterpolationMode.HighQualityBicubic)
            End If
        End Sub

#End Region

#Region "Save"

        ''' <summary>
        ''' Writes the picture to 'Target' (path or file object); an empty path writes it back to its own file.
        ''' </summary>
        Public Function Save(ByVal Target As Object) As Boolean
            Dim f As String
            ' Nothing or an empty string writes the picture back to its own file.
            If Target Is Nothing OrElse (TypeOf Target Is String AndAlso String.IsNullOrEmpty(CStr(Target))) Then
                f = _FileName
            ElseIf TypeOf Target Is String Then
                f = CStr(Target)
            Else
                ' A file object is read late-bound through FullName.
                f = CStr(Target.FullName)
            End If
            If String.IsNullOrEmpty(f) Then
                Me.Error.Raise(0, "No file name", "Picture.Save")
                Return False
            End If
            Try
                ' A JPEG is written segment by segment. Other readers hand over their whole file
                ' through Data(), and a bitmap is written by GDI+.
                If TypeOf _Source Is JPEG Then
                    If Not WriteJPEG(CType(_Source, JPEG), f) Then
                        Me.Error.Raise(0, "No data", "Picture.Save", f)
                        Return False
                    End If
                ElseIf _Source IsNot Nothing Then
                    Dim d As Binary = CType(_Source.Data(), Binary)
                    If d Is Nothing Then
                        Me.Error.Raise(0, "No data", "Picture.Save", f)
                        Return False
                    End If
                    IO.File.WriteAllBytes(f, d.toArray())
                ElseIf _Bitmap IsNot Nothing Then
                    ' GIF and BMP keep their format. Every other bitmap is written as PNG,
                    ' whatever extension the target has.
                    _Bitmap.Save(f, If(_Type = Type.GIF, ImageFormat.Gif, If(_Type = Type.BMP, ImageFormat.Bmp, ImageFormat.Png)))
                Else
                    Return False
                End If
                ' _FileName is updated only on success. Later Save(Nothing) calls and
                ' XMPSideCarFileName then refer to the file just written.
                _FileName = f
                Return True
            Catch ex As Exception
                Me.Error.Raise(0, ex.Message, "Picture.Save", f)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Writes a JPEG's segments to a file: the JPEG brings its Exif segment up to date with its Exif data
        ''' (DataLength), then each segment goes out as marker, length (big-endian) and data; the scan data as it is.
        ''' </summary>
        Protected Shared Function WriteJPEG(ByVal Source As JPEG, ByVal File As String) As Boolean
            ' This has to run before Markers() is read, so that the segment list includes the
            ' current Exif data.
            Source.DataLength(True)
            Dim markers As JPEGMarker() = Source.Markers()
            If markers Is Nothing OrElse markers.Length = 0 Then Return False
            ' FileMode.Create truncates an existing file. Because Load kept the bytes in memory,
            ' the target can be the picture's own file.
            Using fs As New FileStream(File, FileMode.Create, FileAccess.Write)
                For Each m As JPEGMarker In markers
                    Select Case m.Marker
                        ' SOI and EOI are written as just the two marker bytes, with no length and
                        ' no data.
                        Case JPEG_Marker.SOI, JPEG_Marker.EOI
                            fs.WriteByte(&HFF) : fs.WriteByte(m.Marker)
                        ' The scan data is written raw, with no marker or length in front of it.
                        Case JPEG_Marker.DATA
                            Dim d As Byte() = m.Data.getByteArray(0, -1)
                            fs.Write(d, 0, d.Length)
                        Case Else
                            Dim d As Byte() = m.Data.getByteArray(0, -1)
                            ' The length field counts its own two bytes but not the marker: 14
                            ' data bytes give 16, written as 00 10.
                            Dim l As Integer = d.Length + 2
                            fs.WriteByte(&HFF) : fs.WriteByte(m.Marker)
                            fs.WriteByte(CByte(l >> 8)) : fs.WriteByte(CByte(l And &HFF))
                            fs.Write(d, 0, d.Length)
                    End Select
                Next
            End Using
            Return True
        End Function

        ''' <summary>
        ''' Saves the picture and, where its format holds no XMP, writes the XMP packet to a side car file.
        ''' </summary>
        Public Function SaveWithXMP(ByVal Target As Object) As Boolean
            ' The packet is read before Save because Save changes _FileName and with it the side
            ' car location. The packet is taken from the old location and written beside the new
            ' file.
            Dim x As Binary = XMPDataEx
            If Not Save(Target) Then Return False
            ' The check is by _Type, so a GIF, BMP, raw or FAST type gets a side car even when the
            ' target's extension could hold XMP.
            If x IsNot Nothing AndAlso x.Count > 0 AndAlso Not IsFileTypeMetaWriteable(_Type) Then
                IO.File.WriteAllBytes(XMPSideCarFileName, x.toArray())
            End If
            Return True
        End Function

        ''' <summary>
        ''' Rotates the picture: lossless for JPEG, the orientation tag elsewhere.
        ''' </summary>
        Public Function Rotate(ByVal Degrees As JPEG.RotateDegrees, Optional ByRef Title As String = "") As Boolean
            If _Source Is Nothing Then Return False
            Try
                ' The rotation is late-bound. Whatever the reader does for its format decides the
                ' result, and any exception, including a reader without Rotate, is recorded and
                ' gives False.
                Return CBool(_Source.Rotate(Degrees))
            Catch ex As Exception
                Me.Error.Raise(0, ex.Message, "Picture.Rotate", _FileName)
                Return False
            End Try
        End Function

#End Region

#Region "Shared: file types"

        ''' <summary>
        ''' The type of a picture from its first bytes (Fast: the FAST... type that reads only the metadata).
        ''' </summary>
        Public Shared Function GetTypeFromID(ByVal Header As Object, ByVal Fast As Boolean) As Type
            Dim h As Byte()
            If TypeOf Header Is Binary Then
                ' Only the first 32 bytes of a Binary are copied, which is enough for every
                ' signature tested below.
                h = CType(Header, Binary).getByteArray(0, Math.Min(32, CType(Header, Binary).Count))
            ElseIf TypeOf Header Is Byte() Then
                h = CType(Header, Byte())
            Else
                ' A Stream is copied in full to its end just to read its header.
                h = ToBytes(Header)
            End If
            ' Fewer than 4 bytes cannot hold any of the signatures, so the type is Nothing.
            If h Is Nothing OrElse h.Length < 4 Then Return Type.Nothing
            Dim t As Type = Type.Nothing
            ' The signatures are compared as ASCII text of the first 16 bytes at most. ASCII turns
            ' bytes above 127 into '?', which is why JPEG and the first PNG byte are tested as
            ' bytes.
            Dim s As String = System.Text.Encoding.ASCII.GetString(h, 0, Math.Min(h.Length, 16))
            If h(0) = &HFF AndAlso h(1) = &HD8 Then
                t = Type.JPEG
            ElseIf h(0) = &H89 AndAlso s.Substring(1, 3) = "PNG" Then
                t = Type.PNG
            ElseIf s.StartsWith("BM") Then
                t = Type.BMP
            ElseIf s.StartsWith("GIF8") Then
                t = Type.GIF
            ElseIf s.StartsWith("RIFF") AndAlso s.Length >= 12 AndAlso s.Substring(8, 4) = "WEBP" Then
                t = Type.WEBP
            ElseIf s.StartsWith("II" & Chr(&HBC)) Then
                t = Type.JPEGXR
            ElseIf s.StartsWith("IIRO") OrElse s.StartsWith("IIRS") OrElse s.StartsWith("MMOR") Then
                t = Type.ORF
            ElseIf s.StartsWith("FUJIFILM") Then
                t = Type.RAF
            ElseIf s.Length >= 12 AndAlso s.Substring(4, 8) = "ftypcrx " Then
                t = Type.CR3
            ElseIf s.StartsWith("II*" & Chr(0)) OrElse s.StartsWith("MM" & Chr(0) & "*") Then
                ' "CR" at offset 8 after a TIFF header marks CR2. Every other TIFF-structured
                ' file, raw or not, comes out as TIFF here.
                If s.Length >= 10 AndAlso s.Substring(8, 2) = "CR" Then t = Type.CR2 Else t = Type.TIFF
            ElseIf s.StartsWith("P6") OrElse s.StartsWith("P3") Then
                t = Type.PPM
            ElseIf h(0) = &HA AndAlso h(1) <= 5 AndAlso h(2) <= 1 Then
                t = Type.PCX
            End If
            ' Only the listed types have FAST variants. GIF, RAF, PCX and Nothing come back
            ' unchanged.
            If Fast Then
                Select Case t
                    Case Type.JPEG : t = Type.FASTJPEG
                    Case Type.TIFF : t = Type.FASTTIFF
                    Case Type.PNG : t = Type.FASTPNG
                    Case Type.BMP : t = Type.FASTBMP
                    Case Type.WEBP : t = Type.FASTWEBP
                    Case Type.JPEGXR : t = Type.FASTJPEGXR
                    Case Type.CR2 : t = Type.FASTCR2
                    Case Type.CR3 : t = Type.FASTCR3
                    Case Type.ORF : t = Type.FASTORF
                    Case Type.PPM : t = Type.FASTPPM
                End Select
            End If
            Return t
        End Function

        Protected Shared Function ExtensionOf(ByVal File As String) As String
            If String.IsNullOrEmpty(File) Then Return String.Empty
            ' Both ".JPG" and a full path are accepted, e.g. "a.JPG" gives ".jpg". A name without
            ' an extension gives "", which no list contains.
            Dim e As String = If(File.StartsWith("."), File, IO.Path.GetExtension(File))
            Return e.ToLowerInvariant
        End Function

        ''' <summary>
        ''' The file (or extension) is a picture this library reads.
        ''' </summary>
        Public Shared Function TestFileType(ByVal File As String) As Boolean
            Return Array.IndexOf(_Extensions, ExtensionOf(File)) >= 0
        End Function

        Public Shared Function IsFileRaw(ByVal File As String) As Boolean
            Return Array.IndexOf(_RawExtensions, ExtensionOf(File)) >= 0
        End Function

        ''' <summary>
        ''' Metadata (Exif, IPTC, XMP) can be written into the file itself.
        ''' </summary>
        Public Shared Function IsFileTypeMetaWriteable(ByVal File As String) As Boolean
            Return Array.IndexOf(_MetaWriteableExtensions, ExtensionOf(File)) >= 0
        End Function

        Public Shared Function IsFileTypeMetaWriteable(ByVal ImageType As Type) As Boolean
            Select Case ImageType
                ' FAST variants and raw types are not in this list, so they count as not
                ' meta-writable.
                Case Type.JPEG, Type.MPO, Type.JPS, Type.TIFF, Type.PNG, Type.PNS, Type.WEBP, Type.JPEGXR
                    Return True
            End Select
            Return False
        End Function

        Public Shared Function IsFileTypeWriteable(ByVal File As String) As Boolean
            Return Array.IndexOf(_WriteableExtensions, ExtensionOf(File)) >= 0
        End Function

        ''' <summary>
        ''' The extensions this library reads, as "*.ext".
        ''' </summary>
        Public Shared Function CompatibleFileTypes() As String()
            ' Each entry becomes a wildcard such as "*.jpg", in the order of _Extensions.
            Return (From e In _Extensions Select "*" & e).ToArray
        End Function

#End Region

#Region "Shared: scaling"

        ''' <summary>
        ''' Scales a picture to fit into 'Size', keeping its aspect ratio (nearest neighbour, fast).
        ''' </summary>
        ''' <summary>
        ''' The picture scaled to fit into a square of MaxSide pixels.
        ''' </summary>
        Public Shared Function FastResize(ByVal Source As Image, ByVal MaxSide As Integer) As Bitmap
            ' With MaxSide 200, a 4000x3000 picture becomes 200x150.
            Return FastResize(Source, New Size(MaxSide, MaxSide))
        End Function

        Public Shared Function FastResize(ByVal Source As Image, ByVal Size As Size) As Bitmap
            If Source Is Nothing OrElse Size.Width <= 0 OrElse Size.Height <= 0 Then Return Nothing
            ' The factor is the smaller of the two ratios and can be above 1, so small pictures
            ' are enlarged: 80x60 fitted into 160x160 gives f = 2 and 160x120.
            Dim f As Double = Math.Min(Size.Width / Source.Width, Size.Height / Source.Height)
            ' Each side is at least 1 pixel: 10000x10 fitted into 100x100 gives f = 0.01, a height
            ' of round(0.1) = 0, and so 1.
            Dim w As Integer = Math.Max(1, CInt(Math.Round(Source.Width * f))), h As Integer = Math.Max(1, CInt(Math.Round(Source.Height * f)))
            ' The result is always a new 32-bit ARGB bitmap, drawn with low interpolation for
            ' speed.
            Dim r As New Bitmap(w, h, PixelFormat.Format32bppArgb)
            Using g As Graphics = Graphics.FromImage(r)
                g.InterpolationMode = InterpolationMode.Low
                g.DrawImage(Source, New Rectangle(0, 0, w, h))
            End Using
            Return r
        End Function

        ''' <summary>
        ''' Scales a picture to 'Size' (exactly), with the given interpolation where HQ is set.
        ''' </summary>
        Public Shared Function HQScale(ByVal Source As Bitmap, ByVal Size As Size, ByVal HQ As Boolean, ByVal Mode As InterpolationMode) As Bitmap
            If Source Is Nothing Then Return Nothing
            ' The source itself is returned, not a copy, when the size is invalid or already
            ' matches. A caller that disposes the result then disposes the source too.
            If Size.Width <= 0 OrElse Size.Height <= 0 OrElse Size = Source.Size Then Return Source
            ' With HQ the result is 32-bit and drawn with the given Mode. Without HQ it is 24-bit
            ' RGB, drawn bilinear, and Mode is ignored.
            Dim r As New Bitmap(Size.Width, Size.Height, If(HQ, PixelFormat.Format32bppArgb, PixelFormat.Format24bppRgb))
            ' The resolution is copied so that the scaled picture keeps the source's DPI.
            r.SetResolution(Source.HorizontalResolution, Source.VerticalResolution)
            Using g As Graphics = Graphics.FromImage(r)
                g.InterpolationMode = If(HQ, Mode, InterpolationMode.Bilinear)
                g.PixelOffsetMode = PixelOffsetMode.HighQuality
                g.DrawImage(Source, New Rectangle(0, 0, Size.Width, Size.Height))
            End Using
            Return r
        End Function

        ''' <summary>
        ''' Puts a stereo pair into one picture of the given type.
        ''' </summary>
        Public Shared Function Create3DPicture(ByVal LeftImage As Image, ByVal RightImage As Image, ByVal Target As Type, ByVal Quality As Integer,
                                               ByVal Rotation As Types.Bruch_INT, ByVal Convergence As Types.Bruch_INT, ByVal Distance As Types.Bruch_UINT,
                                               Optional ByVal ViewType As StereoViewType = StereoViewType.Unknown, Optional ByVal Separation As Integer = 0) As Picture
            If LeftImage Is Nothing OrElse RightImage Is Nothing Then Return Nothing
            ' A quality of zero or less means 97.
            If Quality <= 0 Then Quality = 97
            Select Case Target
                Case Type.MPO
                    ' New Bitmap copies both images, which are encoded at 4:4:4. The second JPEG
                    ' is attached to the first as its stereo page, together with Rotation,
                    ' Convergence and Distance.
                    Dim First As New JPEG(New Bitmap(LeftImage), Quality, SubSampling.Sampling_4_4_4, False)
                    Dim Second As New JPEG(New Bitmap(RightImage), Quality, SubSampling.Sampling_4_4_4, False)
                    First.MPOAddStereoPicture(Second, Rotation, Convergence, Distance)
                    Return New Picture(First, Type.MPO)
                Case Else
                    ' Side by side; JPS, PNS and the cross formats put the right eye's picture first.
                    Dim l As Image = LeftImage, r As Image = RightImage
                    Select Case Target
                        ' The cross formats swap the images so that the right eye's picture is
                        ' drawn first.
                        Case Type.JPS, Type.PNS, Type.JPEG3DSBSCross, Type.JPEG3DCross
                            l = RightImage : r = LeftImage
                    End Select
                    ' SecondImageLeftEye swaps the images again, so for JPS or PNS it cancels the
                    ' swap above and the left picture comes first.
                    If (ViewType And StereoViewType.SecondImageLeftEye) <> 0 Then
                        Dim t As Image = l : l = r : r = t
                    End If
                    ' The gap is used only when the Separation flag is set, and a negative value
                    ' counts as 0.
                    Dim sep As Integer = If((ViewType And StereoViewType.Separation) <> 0, Math.Max(0, Separation), 0)
                    ' The size comes from the image in the first slot, and the second image is
                    ' drawn into a rectangle of the same size.
                    Dim w As Integer = l.Width, h As Integer = l.Height
                    ' A 1920x1080 pair with HalfSize gives w = 960, so the canvas is 1920 wide
                    ' plus the gap.
                    If (ViewType And StereoViewType.HalfSize) <> 0 OrElse Target = Type.JPEG3DSBSHDTV Then w \= 2
                    Dim b As Bitmap
                    ' With SplitVertical and a gap of 20, a 1920x1080 pair gives a 1920x2180
                    ' canvas, the second image starting at y = 1100.
                    If (ViewType And StereoViewType.SplitVertical) <> 0 Then
                        b = New Bitmap(w, h * 2 + sep, PixelFormat.Format24bppRgb)
                    Else
                        b = New Bitmap(w * 2 + sep, h, PixelFormat.Format24bppRgb)
                    End If
                    Using g As Graphics = Graphics.FromImage(b)
                        ' The black background is what shows in the gap between the two images.
                        g.Clear(Color.Black)
                        g.InterpolationMode = InterpolationMode.HighQualityBicubic
                        g.DrawImage(l, New Rectangle(0, 0, w, h))
                        If (ViewType And StereoViewType.SplitVertical) <> 0 Then
                            g.DrawImage(r, New Rectangle(0, h + sep, w, h))
                        Else
                            g.DrawImage(r, New Rectangle(w + sep, 0, w, h))
                        End If
                    End Using
                    ' PNS gets a PNG reader. JPS and SSI keep their type, and every other target,
                    ' such as the cross or HDTV side-by-side formats, is labelled plain JPEG.
                    Select Case Target
                        Case Type.PNS
                            Dim p As New PNG
                            p.Picture = b
                            Return New Picture(p, Type.PNS)
                        Case Else
                            Return New Picture(New JPEG(b, Quality, SubSampling.Sampling_4_4_4, False), If(Target = Type.JPS OrElse Target = Type.SSI, Target, Type.JPEG))
                    End Select
            End Select
        End Function

#End Region

#Region "Shared: Exif and XMP after a change of the image"

        ''' <summary>
        ''' Sets the Exif size tags after the image was scaled from 'OldSize' to 'NewSize'.
        ''' </summary>
        Public Shared Function ScaleExifInfo(ByVal Exif As Tiff, ByVal OldSize As Size, ByVal NewSize As Size) As Boolean
            If Exif Is Nothing Then Return False
            ' The size tags go into the Exif IFD only. Without that IFD the result is False and
            ' nothing is written.
            Dim e As IFD = Exif.GetIFDByDef(IFDPos.ExifIFD)
            If e Is Nothing Then Return False
            ' The dimensions are written as LONG values. Only NewSize determines them.
            e.TagAdd(New IFDTag(ExifTag.PixelXDimension, CUInt(NewSize.Width), Exif, e, TIFF_IFDType.Long))
            e.TagAdd(New IFDTag(ExifTag.PixelYDimension, CUInt(NewSize.Height), Exif, e, TIFF_IFDType.Long))
            Return True
        End Function

        ''' <summary>
        ''' Sets the Exif size tags after the image was cropped to 'Crop'.
        ''' </summary>
        Public Shared Function CropExifInfo(ByVal Exif As Tiff, ByVal OldSize As Size, ByVal Crop As Rectangle) As Boolean
            ' Only the crop's size counts; its position does not change the size tags.
            Return ScaleExifInfo(Exif, OldSize, Crop.Size)
        End Function

        Protected Shared ReadOnly _XMPRegionNS As String = "http://www.metadataworkinggroup.com/schemas/regions/"
        Protected Shared ReadOnly _XMPAreaNS As String = "http://ns.adobe.com/xmp/sType/Area#"

        ''' <summary>
        ''' Applies 'Change' to every region area (stArea:x/y/w/h, relative 0..1) of the XMP packet.
        ''' </summary>
        Protected Shared Function ChangeXMPRegions(ByVal Doc As XmlDocument, ByVal Change As Func(Of Double(), Double())) As Boolean
            If Doc Is Nothing Then Return False
            Dim ns As New XmlNamespaceManager(Doc.NameTable)
            ns.AddNamespace("stArea", _XMPAreaNS)
            Dim done As Boolean = False
            Dim inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
            ' Elements are matched by namespace URI, whatever prefix the packet uses, and only
            ' when x and y are both attributes.
            For Each n As XmlNode In Doc.SelectNodes("//*[@stArea:x and @stArea:y]", ns)
                Dim a() As XmlAttribute = {n.Attributes("x", _XMPAreaNS), n.Attributes("y", _XMPAreaNS), n.Attributes("w", _XMPAreaNS), n.Attributes("h", _XMPAreaNS)}
                Dim v(3) As Double
                For i As Integer = 0 To 3
                    ' A missing or unparsable attribute is read as 0. A missing attribute is also
                    ' not written back below.
                    If a(i) IsNot Nothing Then Double.TryParse(a(i).Value, Globalization.NumberStyles.Float, inv, v(i))
                Next
                ' Change receives and returns x, y, w and h in that order, at indexes 0 to 3.
                Dim r() As Double = Change(v)
                For i As Integer = 0 To 3
                    ' Up to six decimals are written in invariant culture, so 0.1234567 becomes
                    ' "0.123457" and 0.5 becomes "0.5".
                    If a(i) IsNot Nothing Then a(i).Value = r(i).ToString("0.######", inv)
                Next
                ' The result is True as soon as one region was changed. A packet without regions
                ' gives False.
                done = True
            Next
            Return done
        End Function

        ''' <summary>
        ''' Turns the regions of the XMP packet with the image (Rotate90: clockwise).
        ''' </summary>
        Public Shared Function RotateXMPInfo(ByVal Doc As XmlDocument, ByVal Rotation As TiffOrientation) As Boolean
            Select Case Rotation
                Case TiffOrientation.Rotate90
                    ' x, y, w, h = 0.1, 0.2, 0.3, 0.4 becomes 0.8, 0.1, 0.4, 0.3. Width and height
                    ' swap.
                    Return ChangeXMPRegions(Doc, Function(v) New Double() {1 - v(1), v(0), v(3), v(2)})
                Case TiffOrientation.Rotate270
                    ' x, y, w, h = 0.1, 0.2, 0.3, 0.4 becomes 0.2, 0.9, 0.4, 0.3.
                    Return ChangeXMPRegions(Doc, Function(v) New Double() {v(1), 1 - v(0), v(3), v(2)})
                Case TiffOrientation.Rotate180
                    ' x, y = 0.1, 0.2 becomes 0.9, 0.8, and the size is unchanged.
                    Return ChangeXMPRegions(Doc, Function(v) New Double() {1 - v(0), 1 - v(1), v(2), v(3)})
            End Select
            ' Any other orientation, such as a mirrored one or Unknown, leaves the document as it
            ' was and gives False.
            Return False
        End Function

        ''' <summary>
        ''' Mirrors the regions of the XMP packet with the image.
        ''' </summary>
        Public Shared Function FlipXMPInfo(ByVal Doc As XmlDocument, ByVal Direction As Flip) As Boolean
            Select Case Direction
                Case RenraRia.Picture.Flip.Horizontal
                    ' Only x is mirrored (x becomes 1 - x). The width is kept.
                    Return ChangeXMPRegions(Doc, Function(v) New Double() {1 - v(0), v(1), v(2), v(3)})
                Case RenraRia.Picture.Flip.Vertical
                    Return ChangeXMPRegions(Doc, Function(v) New Double() {v(0), 1 - v(1), v(2), v(3)})
            End Select
            Return False
        End Function

        ''' <summary>
        ''' Moves the regions of the XMP packet into the cropped image (regions outside are clamped).
        ''' </summary>
        Public Shared Function CropXMPInfo(ByVal Doc As XmlDocument, ByVal OldSize As Size, ByVal Crop As Rectangle) As Boolean
            ' Example: old size 1000x800, crop at 200,100 with size 500x400, region x, y, w, h =
            ' 0.3, 0.25, 0.1, 0.1. That gives x = (300 - 200) / 500 = 0.2, y = (200 - 100) / 400 =
            ' 0.25, w = 0.2, h = 0.2. Only x and y are clamped to 0 to 1.
            If OldSize.Width <= 0 OrElse OldSize.Height <= 0 OrElse Crop.Width <= 0 OrElse Crop.Height <= 0 Then Return False
            Return ChangeXMPRegions(Doc, Function(v) New Double() {
                Math.Min(1, Math.Max(0, (v(0) * OldSize.Width - Crop.X) / Crop.Width)),
                Math.Min(1, Math.Max(0, (v(1) * OldSize.Height - Crop.Y) / Crop.Height)),
                v(2) * OldSize.Width / Crop.Width, v(3) * OldSize.Height / Crop.Height})
        End Function

#End Region

#Region "Shared: Exif values"

        ''' <summary>
        ''' "yyyy:MM:dd HH:mm:ss" to a date (Date.MinValue where it is none).
        ''' </summary>
        ''' <summary>
        ''' Appends a line to the program's protocol (conversion reports of the picture classes).
        ''' </summary>
        Public Shared Sub ProtokollAppendText(ByVal Text As String)
            AppFunctions.ProtokollAppendText(Text)
        End Sub

        Public Shared Function ConvertExifDateTimeToDate(ByVal Value As String) As Date
            ' Date.MinValue stands for "no date". ExifDateTimeToDate and the date variables test
            ' for it.
            If String.IsNullOrEmpty(Value) Then Return Date.MinValue
            Dim d As Date
            ' Exif text values often end in NUL, so NULs and spaces are trimmed at both ends
            ' before parsing.
            Dim s As String = Value.Trim(ChrW(0), " "c)
            ' Only these exact patterns are accepted, in invariant culture, so month names or
            ' localized separators never parse.
            If Date.TryParseExact(s, {"yyyy:MM:dd HH:mm:ss", "yyyy:MM:dd HH:mm", "yyyy:MM:dd", "yyyy-MM-dd HH:mm:ss", "yyyy-MM-ddTHH:mm:ss"},
                                  Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, d) Then Return d
            Return Date.MinValue
        End Function

        Public Shared Function ConvertDateToExifDateTime(ByVal Value As Date) As String
            ' Invariant culture keeps ':' as the time separator. In a culture-dependent format
            ' string it could change.
            Return Value.ToString("yyyy:MM:dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' Each header is exactly 8 characters: ASCII plus 3 NULs, JIS plus 5, UNICODE plus 1, and
        ''' 8 NULs for Undefined. The indexes follow UserCommentType.
        ''' </summary>
        Protected Shared ReadOnly _UCHeader As String() = {"ASCII" & New String(ChrW(0), 3), "JIS" & New String(ChrW(0), 5), "UNICODE" & ChrW(0), New String(ChrW(0), 8)}

        ''' <summary>
        ''' The text of a UserComment value: 8 bytes of character code, then the text.
        ''' </summary>
        Public Shared Function ConvertUserCommentValueToString(ByVal Value As Object, ByVal ByteOrder As String) As String
            Dim b As Byte()
            If TypeOf Value Is Byte() Then
                b = CType(Value, Byte())
            ElseIf TypeOf Value Is Binary Then
                b = CType(Value, Binary).toArray
            ElseIf Value Is Nothing Then
                Return String.Empty
            Else
                ' Any other value, such as a String, is returned through CStr without decoding.
                Return CStr(Value)
            End If
            ' A value shorter than the 8-byte header is decoded whole as ASCII.
            If b.Length < 8 Then Return System.Text.Encoding.ASCII.GetString(b).TrimEnd(ChrW(0))
            Dim head As String = System.Text.Encoding.ASCII.GetString(b, 0, 8)
            Dim s As String
            ' ASCII, Undefined and any unknown header decode the text after the header as UTF-8.
            Select Case head
                Case _UCHeader(2)
                    ' The byte order of UCS-2 follows the Exif data; a BOM overrules it.
                    Dim big As Boolean = (ByteOrder = "MM")
                    ' Bytes FE FF after the header force big-endian, and FF FE force
                    ' little-endian, whatever ByteOrder says.
                    If b.Length >= 10 AndAlso b(8) = &HFE AndAlso b(9) = &HFF Then big = True
                    If b.Length >= 10 AndAlso b(8) = &HFF AndAlso b(9) = &HFE Then big = False
                    s = If(big, System.Text.Encoding.BigEndianUnicode, System.Text.Encoding.Unicode).GetString(b, 8, b.Length - 8)
                    ' A decoded byte order mark is removed from the start of the text.
                    s = s.TrimStart(ChrW(&HFEFF))
                Case _UCHeader(1)
                    ' JIS text is decoded with code page 932.
                    s = System.Text.Encoding.GetEncoding(932).GetString(b, 8, b.Length - 8)
                Case Else
                    s = System.Text.Encoding.UTF8.GetString(b, 8, b.Length - 8)
            End Select
            ' Trailing NULs and spaces are trimmed, as cameras pad the comment.
            Return s.TrimEnd(ChrW(0), " "c)
        End Function

        Public Shared Function ConvertUserCommentTagToString(ByVal Tag As Object, ByVal ByteOrder As String) As String
            If Tag Is Nothing Then Return String.Empty
            ' The Value member of the tag is read late-bound.
            Return ConvertUserCommentValueToString(Tag.Value, ByteOrder)
        End Function

        ''' <summary>
        ''' A UserComment tag holding 'Value' in the given character code.
        ''' </summary>
        Public Shared Function ConvertStringToUserCommentTag(ByVal Value As String, ByVal Code As UserCommentType, ByVal ByteOrder As String) As IFDTag
            Dim t As Byte()
            Select Case Code
                Case UserCommentType.Unicode
                    ' Unicode text is written in the byte order of the Exif data, without a byte
                    ' order mark.
                    t = If(ByteOrder = "MM", System.Text.Encoding.BigEndianUnicode, System.Text.Encoding.Unicode).GetBytes(If(Value, ""))
                Case UserCommentType.JIS
                    t = System.Text.Encoding.GetEncoding(932).GetBytes(If(Value, ""))
                Case Else
                    ' ASCII and Undefined both encode as ASCII, so characters outside ASCII become
                    ' '?'.
                    t = System.Text.Encoding.ASCII.GetBytes(If(Value, ""))
            End Select
            ' The upper bound t.Length + 7 gives t.Length + 8 bytes: "Hi" in ASCII makes 10.
            Dim b(t.Length + 7) As Byte
            ' CInt(Code) picks the matching 8-character header from _UCHeader.
            System.Text.Encoding.ASCII.GetBytes(_UCHeader(CInt(Code)), 0, 8, b, 0)
            Array.Copy(t, 0, b, 8, t.Length)
            ' The tag is created without an owning Tiff or IFD.
            Return New IFDTag(ExifTag.UserComment, b, Nothing, Nothing, TIFF_IFDType.Undefined)
        End Function

        ''' <summary>
        ''' The text of a Windows XP tag (XPTitle, XPComment, ...: UCS-2 little endian in BYTE values).
        ''' </summary>
        Public Shared Function ConvertXPTagToString(ByVal Tag As Object) As String
            If Tag Is Nothing Then Return String.Empty
            Dim v As Object = Tag.Value
            Dim b As Byte()
            If TypeOf v Is Byte() Then
                b = CType(v, Byte())
            ElseIf TypeOf v Is Binary Then
                b = CType(v, Binary).toArray
            ElseIf TypeOf v Is String Then
                Return CStr(v).TrimEnd(ChrW(0))
            Else
                Return String.Empty
            End If
            ' XP text is UCS-2 little-endian, so Encoding.Unicode decodes it. Trailing NULs are
            ' trimmed.
            Return System.Text.Encoding.Unicode.GetString(b).TrimEnd(ChrW(0))
        End Function

        ''' <summary>
        ''' The Flash tag's value from its parts (Exif 2.3, 4.6.5).
        ''' </summary>
        Public Shared Function CreateFlash(ByVal Fired As Boolean, ByVal Mode As Integer, ByVal FlashFunction As Integer, ByVal RedEyeMode As Boolean, ByVal FlashReturn As Integer) As UShort
            ' Fired, FlashReturn 3, Mode 2, FlashFunction 0 and RedEye give 1 + 6 + 16 + 0 + 64 =
            ' 87. Each part is masked to its width first.
            Dim v As Integer = If(Fired, 1, 0)
            v = v Or ((FlashReturn And 3) << 1)
            v = v Or ((Mode And 3) << 3)
            v = v Or ((FlashFunction And 1) << 5)
            v = v Or (If(RedEyeMode, 1, 0) << 6)
            Return CUShort(v)
        End Function

        ''' <summary>
        ''' The Flash tag's value as text.
        ''' </summary>
        Public Shared Function ConvertFlashToString(ByVal Value As Integer) As String
            ' 87 reads as "Fired, return detected, compulsory flash suppression, red-eye
            ' reduction", because bit 5 (32) is clear.
            Dim s As New List(Of String)
            s.Add(If((Value And 1) <> 0, "Fired", "Did not fire"))
            ' The values 0 and 1 of the return field add no text.
            Select Case (Value >> 1) And 3
                Case 2 : s.Add("return not detected")
                Case 3 : s.Add("return detected")
            End Select
            Select Case (Value >> 3) And 3
                Case 1 : s.Add("compulsory flash firing")
                Case 2 : s.Add("compulsory flash suppression")
                Case 3 : s.Add("auto mode")
            End Select
            If (Value And &H20) <> 0 Then s.Add("no flash function")
            If (Value And &H40) <> 0 Then s.Add("red-eye reduction")
            Return String.Join(", ", s)
        End Function

        ''' <summary>
        ''' Hex dump of 'Count' bytes from 'Start', 16 to a line, each line led by the level's prefix.
        ''' </summary>
        Public Shared Function HexDump(ByVal Data As Object, ByVal Start As Integer, ByVal Count As Integer, Optional ByVal Level As Integer = 0,
                                       Optional ByVal LevelPrefix As String = vbTab, Optional ByVal Indicator As String = "") As String
            ' Data must be a Binary or a byte array. Other types throw InvalidCastException in
            ' CType.
            Dim b As Byte() = If(TypeOf Data Is Binary, CType(Data, Binary).toArray, CType(Data, Byte()))
            If b Is Nothing Then Return String.Empty
            Dim sb As New System.Text.StringBuilder
            ' The prefix is LevelPrefix repeated Level times, then Indicator: Level 2 with a tab
            ' gives two tabs.
            Dim prefix As String = String.Concat(Enumerable.Repeat(LevelPrefix, Math.Max(0, Level))) & Indicator
            ' The end is clamped to the data length, so a Count past the end dumps only what
            ' exists.
            Dim e As Integer = Math.Min(b.Length, Start + Count)
            ' Start 0 and Count 40 give lines at 00000000, 00000010 and 00000020, the last with 8
            ' bytes.
            For i As Integer = Start To e - 1 Step 16
                sb.Append(prefix).Append(i.ToString("X8")).Append(": ")
                For j As Integer = i To Math.Min(i + 16, e) - 1
                    sb.Append(b(j).ToString("X2")).Append(" "c)
                Next
                ' No line break follows the last line, so a caller can append to it.
                If i + 16 < e Then sb.AppendLine()
            Next
            Return sb.ToString
        End Function

#End Region

#Region "IDisposable"

        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not _Disposed Then
                If disposing Then
                    ' The reader is disposed only when it implements IDisposable.
                    If TypeOf _Source Is IDisposable Then CType(_Source, IDisposable).Dispose()
                    ' _FastExif is disposed only when it is a different object from _Source, so a
                    ' shared instance is not disposed twice.
                    If _FastExif IsNot Nothing AndAlso _FastExif IsNot _Source Then _FastExif.Dispose()
                    _FastExif = Nothing
                    _Source = Nothing
                    _Bitmap = Nothing
                End If
            End If
            ' The flag is set even when disposing is False, so a second call does nothing.
            _Disposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            ' Finalization is suppressed because the managed objects have already been released
            ' above.
            GC.SuppressFinalize(Me)
        End Sub

#End Region

    End Class
End Namespace
