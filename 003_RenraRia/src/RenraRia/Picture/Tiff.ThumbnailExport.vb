#If (_MyType <> "Empty") Then
Imports System.IO
#If _PortablePC = 1 Then
Imports RenraRia.Exif_IPTCcodev4
#Else
Imports RenraRia.Exif_IPTCcode
#End If
Imports Microsoft.WindowsAPICodePack
Imports System.Drawing.Drawing2D

Namespace RenraRia.Picture
    ''' <summary>
    ''' TIFF-Class (Tag Image File Format)
    ''' </summary>
    ''' <remarks>
    ''' <para>
    ''' This is the most incredible and flexible image file combining many differnet variations.
    ''' </para>
    ''' <para>
    ''' <b>Multi picture and multi color type</b><br/>
    ''' It supports multi pictures in the same file. Also the color types are not limited in this format. While it's really 
    ''' a pain to export a multicolor-picture with loaded alpha channel (native pixel format of the <see cref="Care"/>). Also
    ''' the different sample format must be considered.
    ''' </para>
    ''' <para>
    ''' <b>Exif and meta data</b><br/>
    ''' This format (also it's baseline type) contains also the highest (current) level of the IPTC, XMP, Exif and meta data.
    ''' </para>
    ''' <para>
    ''' <b>Multiple tag data</b><br/>
    ''' The tags contained within TIFF are not unique between themself or system or programs. In some cases they contain a very special or
    ''' private data, which are causing problems.
    ''' </para>
    ''' <seealso cref="TiffContainer"/>
    ''' <seealso cref="IFD"/>
    ''' <seealso cref="IFDTag"/>
    ''' <seealso cref="MakerNotes"/>
    ''' </remarks>
    <DebuggerDisplay("Tiff({mv_IDName}): ID={mv_IDNumber}, ByteOrder={mv_ByteOrder}, Pages={Pages}")>
    Partial Public Class Tiff : Inherits TiffContainer : Implements MetaPicture, UNI_Tiff
#Region "Gerneral THM-Functions of Tiff"
        ''' <summary>
        ''' Gets an thumbnail from the internal picture both small and just to the Picasa-format.
        ''' </summary>
        ''' <remarks>
        ''' <para>
        ''' This is an general function and does an auto determination for the TIFF-Type to call the right method.
        ''' </para>
        ''' </remarks>
        Public Function THMExport(Optional SourcePicture As Object = Nothing) As Binary
            ' b holds an aspect ratio (width divided by height), g holds the source bitmap, and c
            ' holds the bitmap scaled to at most 160 pixels.
            Dim b As Double
            Dim g, c As System.Drawing.Bitmap

            Dim myCallBack As New System.Drawing.Image.GetThumbnailImageAbort(AddressOf ThumbnailCallback)
            Dim myCallBackptr As New IntPtr

            ' Only Baseline, Exif and Raw TIFFs and EP TIFFs produce a result. Every other type
            ' reaches the final Return Nothing.
            Select Case TiffType()
#Region "Baseline or EXIF-TIFF"
                Case Type.Baseline, Type.Exif_Tiff, Type.Raw
                    Dim PageCnt As Integer = Pages()
                    If PageCnt <= 0 Then Return Nothing
                    Dim MyBinary As Binary = Nothing

                    ' An embedded thumbnail in the second page is preferred. The first page's
                    ' thumbnail is the fallback.
                    If PageCnt > 1 Then
                        MyBinary = Page(1).ThumbNail
                    End If
                    If MyBinary Is Nothing Then MyBinary = Page(0).ThumbNail
                    ' The TypeOf test fails for Nothing, so this branch runs only when some
                    ' embedded thumbnail was found.
                    If TypeOf MyBinary Is Binary Then
                        Dim myJPEG As New JPEG(MyBinary)
                        ' A thumbnail over 160 pixels on either side is rebuilt from
                        ' GetThumbFromPicture and encoded at quality 75 with S411 subsampling.
                        If myJPEG.Width > 160 OrElse myJPEG.Height > 160 Then
                            myJPEG = New JPEG(myJPEG.GetThumbFromPicture, 75, SubSampling.S411, False)
                        End If
                        MyBinary = Nothing
                        myJPEG.ConvertToThumbnail()
                        ' This Tiff's Exif data is copied into the returned JPEG, so the exported
                        ' thumbnail carries the same metadata.
                        myJPEG.ExifImport(Me)
                        myJPEG.ExifObject.Page(0).PageDelete()
                        ' When the imported Exif IFD has an interoperability IFD, its
                        ' InteroperabilityIndex is set to sENCODING_UNDEFINED. The same adjustment
                        ' is repeated on both later export paths.
                        Dim Tg As IFDTag = myJPEG.ExifObject.Page(0).Tag(ExifTag.ExifIFD)
                        If TypeOf Tg Is IFDTag Then
                            Dim Tg2 As IFDTag = DirectCast(Tg.Value, IFD).Tag(ExifTag.InteroperabilityIFD)
                            If TypeOf Tg2 Is IFDTag Then
                                DirectCast(Tg2.Value, IFD).TagAdd(ExifTag.InteroperabilityIndex, sENCODING_UNDEFINED)
                            End If
                        End If
                        Return myJPEG.Data
                    End If
                    ' No embedded thumbnail exists, so one is rendered from a bitmap. The sources
                    ' are tried in order: the maker-note thumbnail, the format-specific raw
                    ' rendering, the first page's picture, and finally SourcePicture.
                    g = Nothing
#Region "Exif"
                    If ExifExists() Then
                        ' The Exif IFD tag is read as an IFD, and the first maker-note thumbnail
                        ' is decoded into a bitmap.
                        Dim exIFD As IFD = DirectCast(mv_IFD.Tag(ExifTag.ExifIFD).Value, IFD)
                        If exIFD.TagExists(ExifTag.MakerNote) Then
                            Dim m1 As MakerNotes = DirectCast(exIFD.Tag(ExifTag.MakerNote).Value, MakerNotes)
                            If m1.ThumbNailExists Then
                                Dim oJPEG As New JPEG(m1.ThumbNail(0))
                                g = oJPEG.Picture
                            End If
                        End If
                    End If
#End Region
#Region "RAW Thumbnail"
                    ' For Fuji and Olympus, this result replaces any maker-note bitmap. A raw
                    ' thumbnail is requested at 160 pixels wide with the height derived from the
                    ' image ratio. For example, a 4000x3000 image gives b = 1.333 and a size of
                    ' 160x120.
                    Select Case mv_IDName
                        Case ID_FUJI
                            With mv_IFD
                                If .TagExists(ExifTag.JPEGBCompressed) Then
                                    ' When Fuji's JPEGBCompressed tag exists, its bytes are
                                    ' decoded directly instead of rendering the raw data.
                                    g = New System.Drawing.Bitmap(New IO.MemoryStream(DirectCast(.Tag(ExifTag.JPEGBCompressed).Value, Byte()), False))
                                Else
                                    b = Width() / Height()
                                    g = .RawThumbnail(New Size(160, CInt(160 / b)))
                                End If
                            End With
                        Case ID_OLYMPUS
                            b = Width() / Height()
                            g = mv_IFD.RawThumbnail(New Size(160, CInt(160 / b)))
                            ' The Olympus raw thumbnail is turned 90 degrees and then passed
                            ' through AdjustImage with fixed factors.
                            g.RotateFlip(RotateFlipType.Rotate90FlipNone)
                            g = AdjustImage(g, 0.4F, 0.9F, 1.8F)
                    End Select
#End Region
                    If g Is Nothing Then g = Page(0).Picture
#Region "Use given SubSampling picture"
                    ' SourcePicture is used only when it is a JPEG, WebP or PNG. Any other object
                    ' is ignored, and the method returns Nothing.
                    If g Is Nothing Then
                        If TypeOf SourcePicture Is JPEG Then
                            g = DirectCast(SourcePicture, JPEG).Picture
                        ElseIf TypeOf SourcePicture Is WebP Then
                            g = DirectCast(SourcePicture, WebP).Picture
                        ElseIf TypeOf SourcePicture Is PNG Then
                            g = DirectCast(SourcePicture, PNG).Picture
                        End If
                    End If
#End Region
                    If g Is Nothing Then Return Nothing
                    ' The longer side is always set to 160, so a smaller source is enlarged. For
                    ' example, 100x50 gives b = 2 and a size of 160x80, while 50x100 gives 80x160.
                    b = g.Width / g.Height
                    If b > 1 Then
                        c = DirectCast(g.GetThumbnailImage(160, CInt(160 / b), myCallBack, myCallBackptr), System.Drawing.Bitmap)
                    Else
                        c = DirectCast(g.GetThumbnailImage(CInt(160 * b), 160, myCallBack, myCallBackptr), System.Drawing.Bitmap)
                    End If

                    Dim ReturnJPEG As New JPEG(c, 75, SubSampling.S411, False)
                    ReturnJPEG.ConvertToThumbnail()
                    ReturnJPEG.ExifImport(Me)

                    ' The per-format changes below are made in the first IFD of the JPEG's
                    ' imported Exif.
                    Dim curIFD As IFD = ReturnJPEG.ExifObject.Page(0)
                    Select Case mv_IDName
#Region "Fuji"
                        Case ID_FUJI
                            ' Fuji's ISO value is copied into ISOSpeedRatings in the Exif IFD. The
                            ' resolution tags are deleted and re-added as 72/1 with unit 2, which
                            ' is inches under the TIFF rules.
                            With (DirectCast(curIFD.Tag(ExifTag.ExifIFD).Value, IFD))
                                .TagAdd(ExifTag.ISOSpeedRatings, mv_IFD.Tag(ExifTag.ISO).Value)
                            End With
                            curIFD.TagDelete(ExifTag.XResolution)
                            curIFD.TagDelete(ExifTag.YResolution)
                            curIFD.TagAdd(ExifTag.XResolution, New RenraRia.Types.Bruch_UINT(72UI, 1UI))
                            curIFD.TagAdd(ExifTag.YResolution, New RenraRia.Types.Bruch_UINT(72UI, 1UI))
                            curIFD.TagAdd(ExifTag.ResolutionUnit, 2)
#End Region
#Region "Olympus"
                        Case ID_OLYMPUS
                            With mv_IFD 'Copy XMP
                                If .TagExists(ExifTag.XMLPacket) Then
                                    ' Olympus XMP bytes are decoded as UTF-8 and passed, together
                                    ' with the JPEG's Exif root as a Tiff, to
                                    ' SmallFillExifFromXMP.
                                    SmallFillExifFromXMP(DirectCast(curIFD.Root, Tiff), System.Text.Encoding.UTF8.GetString(DirectCast(.Tag(ExifTag.XMLPacket).Value, Byte())))
                                End If
                            End With
#End Region
#Region "CRW"
                        Case ID_CRW
                            ' The raw-data tags are removed from the CRW thumbnail's Exif.
                            curIFD.TagDelete(ExifTag.DCRRawData)
                            curIFD.TagDelete(ExifTag.DCRRawDataOffset)
                            curIFD.TagDelete(ExifTag.DCRRawDataLength)
#End Region
#Region "ORF"
                        Case ID_ORF
                            Dim ReturnTiff As Tiff = ReturnJPEG.ExifObject()
                            ' This runs only when the imported Exif has no maker notes. The object
                            ' returned by Me.MakerNotes then gets the returned JPEG's Exif IFD as
                            ' its Parent. It is filled through FillExifData and attached there
                            ' under a new MakerNote tag.
                            Dim m1 As MakerNotes = ReturnTiff.MakerNotes
                            If m1 Is Nothing Then
                                m1 = Me.MakerNotes
                                If m1 IsNot Nothing Then
                                    Dim ReturnIFD As IFD = ReturnTiff.GetIFDByDef(IFDPos.ExifIFD)
                                    If ReturnIFD IsNot Nothing Then
                                        m1.Parent = ReturnIFD
                                        m1.FillExifData()
                                        Dim tg1 As New IFDTag(ExifTag.MakerNote, Nothing, Nothing, Nothing) With {.InternValue = m1}
                                        ReturnIFD.TagAdd(tg1)
                                    End If
                                End If
                            End If
#End Region
                    End Select
                    curIFD.PageDelete()
                    Dim Tg7 As IFDTag = curIFD.Tag(ExifTag.ExifIFD)
                    ' TryCast of a value that is already an IFDTag only serves here as a check for
                    ' Nothing.
                    Dim Tg8 As IFDTag = TryCast(Tg7, IFDTag)
                    If Tg8 IsNot Nothing Then
                        Dim Tg2 As IFDTag = DirectCast(Tg7.Value, IFD).Tag(ExifTag.InteroperabilityIFD)
                        If TypeOf Tg2 Is IFDTag Then
                            DirectCast(Tg2.Value, IFD).TagAdd(ExifTag.InteroperabilityIndex, sENCODING_UNDEFINED)
                        End If
                    End If
                    Return ReturnJPEG.Data
#End Region
#Region "EP-TIFF"
                Case Type.EP_Tiff
                    ' For EP TIFFs, thumbnail bytes already stored in the thumbnail IFD are
                    ' returned as they are, with no resizing.
                    Dim Prev As IFD = GetThumbnailIFD(Nothing)
                    If Prev IsNot Nothing Then
                        If Prev.ThumbNailExists Then
                            Dim Rtn As New JPEG(Prev.ThumbNail)
                            Return Rtn.Data
                        End If
                        g = Prev.Picture
                        ' The picture is scaled so that its longer side is 160, and the previous
                        ' bitmap is disposed after each replacement. For example, 640x480 becomes
                        ' 160 by CInt(160 / 640 * 480) = 120. A missing size tag throws, is
                        ' swallowed, and leaves the picture unscaled.
                        Try
                            Dim ow As Integer = CInt(Prev.Tag(ExifTag.ImageWidth).Value)
                            Dim oh As Integer = CInt(Prev.Tag(ExifTag.ImageLength).Value)
                            Dim myCallback1 As New System.Drawing.Image.GetThumbnailImageAbort(AddressOf ThumbnailCallback)
                            Dim pointer As New IntPtr
                            If ow > oh Then
                                If ow <> 160 Then
                                    oh = CInt(160 / ow * oh)
                                    ow = 160
                                    Dim nb As System.Drawing.Bitmap = DirectCast(g.GetThumbnailImage(ow, oh, myCallback1, pointer), System.Drawing.Bitmap)
                                    g.Dispose()
                                    g = nb
                                End If
                            Else
                                If oh <> 160 Then
                                    ow = CInt(160 / oh * ow)
                                    oh = 160
                                    Dim nb As System.Drawing.Bitmap = DirectCast(g.GetThumbnailImage(ow, oh, myCallback1, pointer), System.Drawing.Bitmap)
                                    g.Dispose()
                                    g = nb
                                End If
                            End If
                        Catch ex As Exception
                        End Try

                        Dim ReturnJPEG As New JPEG(g, 75, SubSampling.S411, False)
                        ReturnJPEG.ConvertToThumbnail()
                        ' This path calls ExifCreate before ExifImport, whereas the Baseline path
                        ' only calls ExifImport.
                        ReturnJPEG.ExifCreate()
                        ReturnJPEG.ExifImport(Me)
                        ReturnJPEG.ExifObject.Page(0).PageDelete()

                        Dim Tg5 As IFDTag = ReturnJPEG.ExifObject.Page(0).Tag(ExifTag.ExifIFD)
                        Dim Tg8 As IFDTag = TryCast(Tg5, IFDTag)
                        If Tg8 IsNot Nothing Then
                            Dim Tg6 As IFDTag = DirectCast(Tg5.Value, IFD).Tag(ExifTag.InteroperabilityIFD)
                            If TypeOf Tg6 Is IFDTag Then
                                DirectCast(Tg6.Value, IFD).TagAdd(ExifTag.InteroperabilityIndex, sENCODING_UNDEFINED)
                            End If
                        End If

                        Return ReturnJPEG.Data
                    End If
#End Region
            End Select

            ' This is reached for other TIFF types and for an EP TIFF without a thumbnail IFD.
            Return Nothing
        End Function

        ''' <summary>Callback for the thumbnail creation, always returns True.</summary>
        Private Shared Function ThumbnailCallback() As Boolean
            ' Returning True satisfies the GetThumbnailImage abort delegate.
            Return True
        End Function
#End Region
#Region "Shared functions"
        ''' <summary>
        ''' Resize bitmap fast with checks via the thumbnail function.
        ''' </summary>
        ''' <param name="SourceBitmap">Input bitmap for resizing</param>
        ''' <param name="Size">New size</param>
        ''' <returns>Resized bitmap</returns>
        Public Shared Function FastResize(SourceBitmap As System.Drawing.Bitmap, Size As Size, Optional KeepSideRelation As Boolean = True) As System.Drawing.Bitmap
            ' When the size already matches, the same instance is returned. A caller may therefore
            ' get back its own bitmap rather than a new one.
            If SourceBitmap.Size = Size Then Return SourceBitmap

            Dim myCallBack As New System.Drawing.Image.GetThumbnailImageAbort(AddressOf ThumbnailCallback)
            Dim myCallBackptr As New IntPtr

            ' When the ratio is kept, a landscape source is fitted to Size.Width and any other
            ' source to Size.Height. For example, 800x600 into 200x200 gives 200x150. With Size
            ' 200x100, a 300x600 source gives 50x100.
            If KeepSideRelation Then
                Dim SourceWidth As Double = SourceBitmap.Width, SourceHeight As Double = SourceBitmap.Height
                Dim AspectRatio As Double = SourceWidth / SourceHeight
                If AspectRatio > 1 Then
                    Return DirectCast(SourceBitmap.GetThumbnailImage(Size.Width, CInt(Size.Width / AspectRatio), myCallBack, myCallBackptr), System.Drawing.Bitmap)
                End If
                Return DirectCast(SourceBitmap.GetThumbnailImage(CInt(Size.Height * AspectRatio), Size.Height, myCallBack, myCallBackptr), System.Drawing.Bitmap)
            End If
            Return DirectCast(SourceBitmap.GetThumbnailImage(Size.Width, Size.Height, myCallBack, myCallBackptr), System.Drawing.Bitmap)
        End Function

        ''' <summary>
        ''' Resize bitmap via WIC with checks.
        ''' </summary>
        ''' <param name="SourceBitmap">Input bitmap for resizing</param>
        ''' <param name="Size">New size</param>
        ''' <returns>Resized bitmap</returns>
        Public Shared Function FastResize(SourceBitmap As System.Windows.Media.Imaging.BitmapSource, Size As Size, Optional KeepSideRelation As Boolean = True) As System.Windows.Media.Imaging.BitmapSource
            Dim i As Integer = SourceBitmap.PixelWidth, j As Integer = Size.Width
            Dim ScaleTransform As System.Windows.Media.ScaleTransform
            ' The source is returned unchanged only when both the pixel width and the pixel height
            ' match the target.
            If i = j Then
                Dim k As Integer = SourceBitmap.PixelHeight, l As Integer = Size.Height
                If k = l Then
                    Return SourceBitmap
                End If
            End If
            If KeepSideRelation Then
                Dim SourceWidth As Double = CDbl(SourceBitmap.PixelWidth), SourceHeight As Double = SourceBitmap.PixelHeight
                Dim AspectRatio As Double = SourceWidth / SourceHeight
                If AspectRatio > 1 Then
                    ScaleTransform = New System.Windows.Media.ScaleTransform(SourceWidth / Size.Width, SourceHeight / (Size.Width / AspectRatio))
                Else
                    ScaleTransform = New System.Windows.Media.ScaleTransform(SourceBitmap.PixelWidth / (Size.Height * AspectRatio), SourceBitmap.PixelHeight / Size.Height)
                End If
            Else
                ScaleTransform = New System.Windows.Media.ScaleTransform(CDbl(SourceBitmap.PixelWidth) / CDbl(Size.Width), CDbl(SourceBitmap.PixelHeight) / CDbl(Size.Height))
            End If
            ' TransformedBitmap applies the scale. The result is copied into a WriteableBitmap and
            ' frozen, which makes it read-only and usable from other threads.
            Dim bs As System.Windows.Media.Imaging.BitmapSource = New System.Windows.Media.Imaging.TransformedBitmap(SourceBitmap, ScaleTransform)
            Dim nBM As New System.Windows.Media.Imaging.WriteableBitmap(bs)
            nBM.Freeze()
            Return nBM
        End Function
#End Region
#Region "Windows 7 ICC-profile pack"
        ''' <summary>
        ''' Get bytes from Hex: 0x8773 (The color profile of the shot if working with Color Management)
        ''' </summary>
        ''' <value></value>
        ''' <remarks>This length of this can be between 0 and ULONG_MAX.</remarks>
        Public Overrides Property ICCData() As Binary
            Get
                ' Nothing is returned before initialisation or without an ICC tag. A tag of Length
                ' 0 falls out of the Select and also gives Nothing. A one-element value is held as
                ' a single Byte and is wrapped into a one-byte array.
                If mv_Init AndAlso mv_IFD.TagExists(ExifTag.ICC_Profile) Then
                    With mv_IFD.Tag(ExifTag.ICC_Profile)
                        Select Case .Length
                            Case 0
                            Case 1
                                Return New Binary(New Byte() {DirectCast(.Value, Byte)}, ENT_Encoding)
                            Case Else : Return New Binary(DirectCast(.Value, Byte()), ENT_Encoding)
                        End Select
                    End With
                End If
                Return Nothing
            End Get
            Set(value As Binary)
                ' The setter does not check mv_Init. It replaces or adds the root ICC tag and
                ' marks the Tiff dirty so that the change is written.
                If mv_IFD.TagExists(ExifTag.ICC_Profile) Then
                    mv_IFD.Tag(ExifTag.ICC_Profile).Value = value
                Else
                    mv_IFD.TagAdd(ExifTag.ICC_Profile, value)
                End If
                Dirty = True
            End Set
        End Property

        ''' <summary>
        ''' Get bytes from Hex: 0x8773 (The color profile of the shot if working with Color Management)
        ''' </summary>
        ''' <value></value>
        ''' <remarks>This length of this can be between 0 and ULONG_MAX.</remarks>
        Public Overloads Property ICCData(Page As UInteger) As Binary
            Get
                If mv_Init Then
                    ' Page selects the IFD by index. A Length of 1 is wrapped the same way as in
                    ' the root property.
                    Dim myTag As IFD = DirectCast(Me.Page(Page), IFD)
                    If myTag IsNot Nothing Then
                        If myTag.TagExists(ExifTag.ICC_Profile) Then
                            With myTag.Tag(ExifTag.ICC_Profile)
                                Select Case .Length
                                    Case 0 : Return Nothing 'No Binary return, because this tag was createable before assignment.
                                    Case 1
                                        Return New Binary(New Byte() {DirectCast(.Value, Byte)}, ENT_Encoding)
                                    Case Else : Return New Binary(DirectCast(.Value, Byte()), ENT_Encoding)
                                End Select
                            End With
                        End If
                    End If
                End If
                Return Nothing
            End Get
            Set(value As Binary)
                ' For a page that does not exist, nothing is stored and the Tiff is not marked
                ' dirty.
                Dim myTag As IFD = Me.Page(Page)
                If myTag IsNot Nothing Then
                    If myTag.TagExists(ExifTag.ICC_Profile) Then
                        myTag.Tag(ExifTag.ICC_Profile).Value = value
                    Else
                        myTag.TagAdd(ExifTag.ICC_Profile, value)
                    End If
                    Dirty = True
                End If
            End Set
        End Property
#End Region
#Region "IPTCcode"
        ''' <summary>
        ''' Set and get complete IPTC-String
        ''' </summary>
        ''' <value></value>
        Public Property IPTCData() As Binary Implements MetaPicture.IPTCData
            Get
                ' The IPTC tag value is handed out as the stored Binary.
                If mv_Init AndAlso mv_IFD.TagExists(ExifTag.IPTC_Data) Then Return DirectCast(mv_IFD.Tag(ExifTag.IPTC_Data).Value, Binary)
                Return Nothing
            End Get
            Set(value As Binary)
                ' Clearing IPTC also removes the App13 resource named NameResoursesName from the
                ' Photoshop settings. If the rebuilt App13 data comes out empty, the Photoshop tag
                ' is dropped entirely. When no IPTC tag exists, nothing changes and Dirty is left
                ' as it was.
                If value Is Nothing OrElse value.Count = 0 Then
                    If Not mv_IFD.TagExists(ExifTag.IPTC_Data) Then Exit Property
                    mv_IFD.TagDelete(ExifTag.IPTC_Data)
                    If mv_IFD.TagExists(ExifTag.PhotoshopSettings) Then
                        Dim myApp13 As App13
                        With mv_IFD.Tag(ExifTag.PhotoshopSettings)
                            myApp13 = New App13(New Binary(DirectCast(.ValueBySpecialIFDTypeArray(TIFF_IFDType.BYTE), Byte()), Nothing), 0)
                        End With
                        If myApp13.TagExists(App13.NameResoursesName) Then
                            myApp13.TagDelete(App13.NameResoursesName)
                            myApp13.Dirty = True
                            Dim AppData As Binary = myApp13.Data
                            If myApp13.Data IsNot Nothing AndAlso myApp13.Data.Count <> 0 Then
                                Dim tg1 As IFDTag = mv_IFD.Tag(ExifTag.PhotoshopSettings)
                                tg1.ValueType = IFDTag.TiffValueType(ExifTag.PhotoshopSettings)
                                tg1.Value = AppData.toArray
                            Else
                                mv_IFD.TagDelete(ExifTag.PhotoshopSettings)
                            End If
                        End If
                    End If
                    Dirty = True
                    Exit Property
                End If
                If mv_IFD.TagExists(ExifTag.IPTC_Data) Then
                    mv_IFD.Tag(ExifTag.IPTC_Data).Value = value
                Else
                    mv_IFD.TagAdd(ExifTag.IPTC_Data, value)
                End If
                ' After the IPTC bytes are stored, their MD5 digest is written into the Photoshop
                ' App13 block under NameResoursesName. A new non-JPEG App13 is created when the
                ' block is missing. IPTCCheckSum reads this digest back.
                Dim Tg As IFDTag = mv_IFD.Tag(ExifTag.PhotoshopSettings)
                Dim myApp13_ As App13
                If Tg Is Nothing Then
                    myApp13_ = New App13 With {.IsJPEG = False}
                Else
                    myApp13_ = New App13(New Binary(DirectCast(Tg.ValueBySpecialIFDTypeArray(TIFF_IFDType.BYTE), Byte()), Nothing), 0)
                End If
                If myApp13_.TagExists(App13.NameResoursesName) Then
                    myApp13_(App13.NameResoursesName).Data = New Binary(value.MD5, Nothing)
                    myApp13_.Dirty = True
                Else
                    myApp13_.TagAdd(App13.NameResoursesName).Data = New Binary(value.MD5, Nothing)
                End If
                If Tg Is Nothing Then
                    ' The App13 bytes are written back as the Photoshop settings value. An
                    ' existing tag gets its value type reset to the standard type for that tag.
                    mv_IFD.TagAdd(ExifTag.PhotoshopSettings, myApp13_.Data.toArray)
                Else
                    Tg.ValueType = IFDTag.TiffValueType(ExifTag.PhotoshopSettings)
                    Tg.Value = myApp13_.Data.toArray
                End If
                Dirty = True
            End Set
        End Property

        ''' <summary>
        ''' Set and get checksum-bytes
        ''' </summary>
        ''' <value></value>
        Public Property IPTCCheckSum() As Byte()
            Get
                ' An empty array, never Nothing, is returned when there is no Photoshop block or
                ' no checksum resource in it.
                Dim Tg As IFDTag = mv_IFD.Tag(ExifTag.PhotoshopSettings)
                If Tg Is Nothing Then Return New Byte() {}
                Dim myApp13 As New App13(New Binary(DirectCast(Tg.ValueBySpecialIFDTypeArray(TIFF_IFDType.BYTE), Byte()), Nothing), 0)
                With myApp13
                    If .TagExists(App13.NameResoursesName) Then
                        Return .Item(App13.NameResoursesName).Data.toArray()
                    End If
                End With
                Return New Byte() {}
            End Get
            Set(value As Byte())
                Dim Tg As IFDTag = mv_IFD.Tag(ExifTag.PhotoshopSettings)
                Dim myApp13 As App13 = Nothing
                If Tg Is Nothing Then
                    ' An empty or Nothing value removes the checksum resource if it is present,
                    ' and changes nothing when it is absent. A non-empty value replaces or adds
                    ' the resource.
                    If value Is Nothing OrElse value.Length = 0 Then Exit Property
                    myApp13 = New App13 With {.IsJPEG = False}
                Else
                    myApp13 = New App13(New Binary(DirectCast(Tg.ValueBySpecialIFDTypeArray(TIFF_IFDType.BYTE), Byte()), Nothing), 0)
                End If
                With myApp13
                    If .TagExists(App13.NameResoursesName) Then
                        If value Is Nothing OrElse value.Length = 0 Then
                            .TagDelete(App13.NameResoursesName)
                        Else
                            .Item(App13.NameResoursesName).Data = New Binary(value, Nothing)
                            .Dirty = True
                        End If
                    Else
                        If value Is Nothing OrElse value.Length = 0 Then Exit Property
                        .TagAdd(App13.NameResoursesName).Data = New Binary(value, Nothing)
                        .Dirty = True
                    End If
                End With
                ' The App13 bytes are stored through TagAdd whether or not the Photoshop tag
                ' already existed.
                mv_IFD.TagAdd(ExifTag.PhotoshopSettings, myApp13.Data.toArray)
            End Set
        End Property
#End Region

    End Class

End Namespace
#End If
