Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.CompilerServices

Namespace RenraRia.Picture

    <DebuggerDisplay("Tiff({mv_IDName}): ID={mv_IDNumber}, ByteOrder={mv_ByteOrder}, Pages={Pages}")>
    Partial Public Class Tiff
        Inherits TiffContainer
        Implements MetaPicture, UNI_Tiff

#Region "Thumbnail"

        ''' <summary>
        ''' Creates a thumbnail image in the Tiff Meta object
        ''' </summary>
        ''' <param name="tType">The type of thumbnail to create (Preview or EXIF thumbnail) in the Tiff Metadata object. As a convention (Canon, Exif standard) the thumbnail is placed in the second IFD (PageNr = 1).</param>
        ''' <param name="tMeth">The method used to create the thumbnail</param>
        ''' <returns>If any Thumbnail was successfully created or overwritten, "True" is returned</returns>
        ''' <remarks>If a Thumbnail is present, this function (probably) won't generate any thumbnail, since this is seen as created by the camera manufacturer, and therefore still valid</remarks>
        Public Function ThumbnailCreate(ByVal tType As ThumbType, ByVal tMeth As JPEG.ThumbCreate) As Boolean
            Dim oComp As IFDTag = mv_IFD.Tag(ExifTag.Compression)
            ' With the PostEdit method, the whole IFD chain is checked first. If any IFD already
            ' holds a thumbnail, the method stops and creates nothing. Every other method goes
            ' straight to the type dispatch below.
            Select Case tMeth
                Case JPEG.ThumbCreate.PostEdit
                    Dim currIFD As IFD = mv_IFD
                    ' The walk follows Child links from the root IFD and ends at the first IFD
                    ' whose Child is Nothing.
                    While Not currIFD Is Nothing
                        If currIFD.ThumbNailExists Then
                            Return False
                        End If
                        currIFD = currIFD.Child
                    End While
            End Select

            Dim Bmp As Bitmap
            Dim jpgThumb As JPEG
            Dim bGrayScale As Boolean
            Dim encCompression As EncoderParameter
            Dim encColorDepth As EncoderParameter
            Dim encParams As EncoderParameters
            Dim encInfo As ImageCodecInfo
            Dim msPreview As MemoryStream
            Dim bmpPreview As Bitmap
            Dim tPreview As Tiff
            ' ThumbType.All picks the preview path in two cases: a single page without Exif, or
            ' several pages where the second IFD has no thumbnail. In every other All case,
            ' control leaves this Select and falls into the CreateThumbnail label just below it.
            ' EXIFThumbnail and Thumbnail jump to the thumbnail path, and both preview types jump
            ' to the preview path.
            Select Case tType
                Case ThumbType.All
                    ' Without a root IFD there is no picture to take the thumbnail or preview
                    ' from.
                    If mv_IFD Is Nothing Then
                        Return False
                    End If
                    If Pages() = 1 Then
                        If Not ExifExists() Then
                            GoTo CreatePreview
                        End If
                    ElseIf Not mv_IFD.Child.ThumbNailExists Then
                        GoTo CreatePreview
                    End If
                Case ThumbType.EXIFThumbnail, ThumbType.Thumbnail
                    GoTo CreateThumbnail
                Case ThumbType.Preview, ThumbType.LargePreview
                    GoTo CreatePreview
                Case Else
                    Return False
            End Select

' This label is reached by the GoTo for the thumbnail types and also by fall-through from
' ThumbType.All. In both cases the thumbnail is written into the second IFD.
CreateThumbnail:
            ' PageAdd is called so that mv_IFD.Child is available for the With block below.
            If mv_IFD.Child Is Nothing Then
                mv_IFD.PageAdd("")
            End If
            With mv_IFD.Child
                ' An existing thumbnail is overwritten, and an empty second IFD (for example one
                ' just added) is filled. A second IFD that holds tags but no thumbnail is left
                ' untouched, and the method returns False below.
                If .ThumbNailExists OrElse .Count = 0 Then
                    ' Thumbnail is ALWAYS from FIRST IFD (pre-edit image, camera)
                    Bmp = mv_IFD.Picture(New Drawing.Size(160, 160), False)
                    If Bmp.Width > 160 OrElse Bmp.Height > 160 Then
                        ' Picture is asked for a 160 by 160 size, but the result is checked again
                        ' here because it can still be larger. Only a larger bitmap goes through
                        ' GetFastResizedImage, which fits its longer side to 160 pixels. Either
                        ' way the bitmap is encoded as a JPEG at quality 75 with YCbCr 4:2:0
                        ' subsampling.
                        jpgThumb = New JPEG(GetFastResizedImage(Bmp, 160), 75, SubSampling.YCbCr420, False)
                    Else
                        jpgThumb = New JPEG(Bmp, 75, SubSampling.YCbCr420, False)
                    End If
                    ' The source bitmap is disposed once the JPEG has been constructed from it.
                    Bmp.Dispose()
                    ' The bytes stored in the second IFD come from the JPEG after
                    ' ConvertToThumbnail, not from the plain encoded bitmap.
                    jpgThumb.ConvertToThumbnail()
                    .ThumbNail = jpgThumb.Data
                    Dirty = True ' Make sure new thumbnail is written to file
                    Return True
                End If
            End With
            ' The second IFD already carries other content, so no thumbnail is written.
            Return False

' This label is reached only by a GoTo. The preview is stored as an entire IFD that replaces the
' current second IFD, instead of as thumbnail bytes inside it.
CreatePreview:
            If mv_IFD.Child Is Nothing Then
                mv_IFD.PageAdd("")
            End If
            With mv_IFD.Child
                ' Only a second IFD that is a thumbnail IFD or is empty gets replaced. Any other
                ' second IFD is kept, and the method returns False.
                If .IsThumbnail OrElse .Count = 0 Then
                    ' The flag is fixed to False, so Picture gets False as its second argument. It
                    ' also means the colour branch with a 24-bit colour depth parameter is the one
                    ' taken below.
                    bGrayScale = False
                    ' The picture is capped at 160 pixels on its longer side. A Nothing from
                    ' Picture passes through GetFastResizedImage as Nothing and ends the method
                    ' with False.
                    bmpPreview = GetFastResizedImage(mv_IFD.Picture(New Drawing.Size(160, 160), bGrayScale), 160)
                    If bmpPreview Is Nothing Then
                        Return False
                    End If
                    ' The bitmap is saved into this memory stream. The stream's bytes are then
                    ' parsed as a Tiff so that its first page can be cloned.
                    msPreview = New MemoryStream()
                    encColorDepth = Nothing
                    encInfo = JPEG.GetEncoderInfo("")
                    ' CLng(Fix(...)) turns the enum value into the Long that the EncoderParameter
                    ' constructor overload takes.
                    encCompression = New EncoderParameter(Encoder.Compression, CLng(Fix(EncoderValue.CompressionNone)))
                    If bGrayScale Then
                        encParams = New EncoderParameters(1)
                    Else
                        ' Index 0 always holds the compression parameter. Index 1 holds the colour
                        ' depth only when two slots are allocated.
                        encParams = New EncoderParameters(2)
                        encColorDepth = New EncoderParameter(Encoder.ColorDepth, 24L)
                        encParams.Param(1) = encColorDepth
                    End If
                    encParams.Param(0) = encCompression
                    bmpPreview.Save(msPreview, encInfo, encParams)
                    ' All encoder parameters are disposed right after Save, because nothing reads
                    ' them afterwards.
                    encCompression.Dispose()
                    If encColorDepth IsNot Nothing Then
                        encColorDepth.Dispose()
                    End If
                    encParams.Dispose()
                    ' 42 is the TIFF identifier value. The bytes just written are read back into a
                    ' temporary Tiff so that a ready-made IFD can be taken from it.
                    tPreview = New Tiff(New Binary(msPreview.ToArray(), Nothing, "", BinaryCharSet.Default, -1), 42US, "", True, Nothing, Nothing, Nothing)
                    msPreview.Close()
                    msPreview.Dispose()
                    msPreview = Nothing
                    ' The first page of the temporary Tiff is cloned, with Me as the first
                    ' argument. The clone replaces whatever second IFD this Tiff had before.
                    mv_IFD.Child = tPreview.Page(0UI).Clone(Me, tPreview.Page(0UI))
                    With mv_IFD.Child
                        ' NewSubfileType 1 marks a reduced-resolution image under the TIFF rules.
                        ' PageNr 1 matches the IFD's position as the second page.
                        .TagAdd(ExifTag.NewSubfileType, 1, TIFF_IFDType.Unknown)
                        .PageNr = 1
                        .Name = ""
                    End With
                    tPreview = Nothing
                    ' Without this flag, the replaced second IFD would not be written when the
                    ' file is saved.
                    Dirty = True ' Make sure new preview is written to file
                    Return True
                End If
            End With
            Return False

        End Function

        ''' <summary>
        ''' Creates a FAST low-level nearest neightbor resized image to replace 
        ''' ordinary {GDI.NET} high quality resizing, used only for Thumbnail.
        ''' </summary>
        ''' <param name="bmpToResize">The {GDI.NET} image to resize (always resized to fit within 160x160)</param>
        ''' <returns>An image resized by low-level nearest neightbor resampling technique</returns>
        ''' <remarks>This is much faster than the standard high quality method and in quality good enough for Thumbnail's</remarks>
        Public Function GetFastResizedImage(ByVal bmpToResize As Bitmap, ByVal hSize As Integer) As Bitmap
            ' hSize plays no part in the size. The limit of 160 pixels is written into the code
            ' below.
            Dim bReturn As Bitmap
            If bmpToResize Is Nothing Then
                Return Nothing
            End If
            ' Only an image with either side above 160 is shrunk. The longer side becomes 160 and
            ' the other side keeps the aspect ratio. For example, 1000x500 gives a ratio of 2 and
            ' a result of 160x80, while 300x600 gives a ratio of 0.5 and a result of 80x160. A
            ' square image takes the else branch and becomes 160x160.
            If bmpToResize.Width > 160 OrElse bmpToResize.Height > 160 Then
                ' Resize to fixed size, VERY simple for now!!
                Dim dRatio As Double = bmpToResize.Width / bmpToResize.Height
                ' GetThumbnailImage requires an abort delegate, and ThumbnailCallback always
                ' returns True.
                Dim ImageCallback As New Image.GetThumbnailImageAbort(AddressOf ThumbnailCallback)
                Dim pCallbackData As IntPtr = New IntPtr()
                If dRatio > 1 Then
                    bReturn = CType(bmpToResize.GetThumbnailImage(160, CInt(160 / dRatio), ImageCallback, pCallbackData), Bitmap)
                Else
                    bReturn = CType(bmpToResize.GetThumbnailImage(CInt(160 * dRatio), 160, ImageCallback, pCallbackData), Bitmap)
                End If
                Return bReturn
            End If
            ' A small image is returned as a clone, so the caller always receives a bitmap
            ' separate from the one passed in.
            Return CType(bmpToResize.Clone, Bitmap)

        End Function

#End Region

        ''' <summary>
        ''' Get the current width in pixels of the image according to DNG specification
        ''' </summary>
        ''' <returns>The active image width in pixels</returns>
        Public Overrides Function Width() As Integer Implements MetaPicture.Width
            ' Each raw format keeps its pixel width in a different place, so the lookup depends on
            ' the format name. A format branch that ends without returning continues to the
            ' generic TIFF lookup after this Select.
            Select Case mv_IDName
                Case "MRW"
                    If TypeOf mv_IFD Is IFD Then
                        Try
                            ' For MRW there are three attempts, each in a nested Try. First comes
                            ' the RawImageWidth inside the PentaxEXIF IFD under the Exif IFD. Next
                            ' comes element 2 of the UInt16 array in maker-note tag &H12. Last
                            ' comes the root ImageWidth. If all three fail, the result is 0.
                            Return CType(CType(CType(mv_IFD.Tag(ExifTag.Exif).Value, IFD).Tag(ExifTag.PentaxEXIF).Value, IFD).Tag(ExifTag.RawImageWidth).Value, Integer)
                        Catch ex1 As Exception
                            Try
                                Return CType(CType(CType(mv_IFD.Tag(ExifTag.Exif).Value, IFD).Tag(ExifTag.MakerNote).Value, MakerNotes).IFD.Tag(CType(&H12, ExifTag)).Value, UInt16())(2)
                            Catch ex2 As Exception
                                Try
                                    Return CType(mv_IFD.Tag(ExifTag.ImageWidth).Value, Integer)
                                Catch ex3 As Exception
                                    Return 0
                                End Try
                            End Try
                        End Try
                    Else
                        Return 0
                    End If
                ' A SubIFDs tag with Length 1 holds a single IFD; with a larger Length it holds an
                ' IFD array, whose first entry is used.
                Case "Canon_CR2", "DNG"
                    If TypeOf mv_IFD Is IFD Then
                        Try
                            Dim tIFD As IFDTag = mv_IFD.Tag(ExifTag.SubIFDs)
                            If tIFD.Length = 1 Then
                                Return CType(CType(tIFD.Value, IFD).Tag(ExifTag.ImageWidth).Value, Integer)
                            Else
                                Return CType((CType(tIFD.Value, IFD())(0).Tag(ExifTag.ImageWidth).Value), Integer)
                            End If
                        Catch ex As Exception
                            Return 0
                        End Try
                    Else
                        Return 0
                    End If
                ' These formats read the width from the second SubIFD. Any missing tag or short
                ' array throws and gives 0.
                Case "Nikon_NEF", "Olympus_ORF"
                    If TypeOf mv_IFD Is IFD Then
                        Try
                            Return CType((CType(mv_IFD.Tag(ExifTag.SubIFDs).Value, IFD())(1).Tag(ExifTag.ImageWidth).Value), Integer)
                        Catch ex As Exception
                            Return 0
                        End Try
                    Else
                        Return 0
                    End If
                Case "FujiFilm_RAF"
                    If TypeOf mv_IFD Is IFD Then
                        Try
                            Return CType(CType(mv_IFD.Tag(ExifTag.SubIFDs).Value, IFD).Tag(ExifTag.ImageWidth).Value, Integer)
                        Catch ex As Exception
                            Return 0
                        End Try
                    Else
                        Return 0
                    End If
                ' Length 0 gives 0. A chosen IFD with no tags returns nothing here, so it falls
                ' through to the generic lookup.
                Case "Pentax_PEF", "BigTIFF"
                    If TypeOf mv_IFD Is IFD Then
                        Dim tIFD As IFDTag = mv_IFD.Tag(ExifTag.SubIFDs)
                        If tIFD Is Nothing Then
                            Return 0
                        End If
                        Dim tRes As IFD
                        Select Case tIFD.Length
                            Case 1
                                tRes = CType(tIFD.Value, IFD)
                            Case Is > 1
                                tRes = CType(tIFD.Value, IFD())(0)
                            Case Else
                                Return 0
                        End Select
                        Try
                            If tRes.Count <> 0 Then
                                Return CType(tRes.Tag(ExifTag.ImageWidth).Value, Integer)
                            End If
                        Catch ex As Exception
                            Return 0
                        End Try
                    Else
                        Return 0
                    End If
                ' If the SubIFD has no readable ImageWidth, the width of the decoded thumbnail is
                ' used. Without a thumbnail the result is 0.
                Case "Canon_CRW"
                    If TypeOf mv_IFD Is IFD Then
                        Dim tIFD As IFDTag = mv_IFD.Tag(ExifTag.SubIFDs)
                        If tIFD Is Nothing Then
                            Return 0
                        End If
                        Dim tRes As IFD
                        Select Case tIFD.Length
                            Case 1
                                tRes = CType(tIFD.Value, IFD)
                            Case Is > 1
                                tRes = CType(tIFD.Value, IFD())(0)
                            Case Else
                                Return 0
                        End Select
                        Try
                            Return CType(tRes.Tag(ExifTag.ImageWidth).Value, Integer)
                        Catch ex As Exception
                            If mv_IFD.ThumbNailExists Then
                                Return GetThumbSize(mv_IFD.ThumbNail).Width
                            End If
                        End Try
                    End If
                    Return 0
                Case "Panasonic_RAW"
                    ' Only ID 85 computes the width as right border minus left border, for example
                    ' 4000 - 8 = 3992. Other Panasonic IDs fall through to the generic lookup.
                    If mv_IDNumber = 85 Then
                        Try
                            Return DirectCast(mv_IFD.Tag(ExifTag.SensorRightBorder).Value, UShort) - DirectCast(mv_IFD.Tag(ExifTag.SensorLeftBorder).Value, UShort)
                        Catch ex As Exception
                            Return 0
                        End Try
                    End If
                Case "PhaseOne_IIQ"
                    If TypeOf mv_IFD Is IFD Then
                        Try
                            Dim tIFD As IFDTag = mv_IFD.Tag(ExifTag.SubIFDs)
                            Return CType((CType(tIFD.Value, IFD())(1).Tag(ExifTag.ImageWidth).Value), Integer)
                        Catch ex As Exception
                            Return 0
                        End Try
                    Else
                        Return 0
                    End If
                ' The width comes from the first SubIFD. When the SubIFDs tag is missing or empty,
                ' it is derived from the RawInfo bytes instead. Any exception is swallowed, and
                ' the generic lookup follows.
                Case "Sinar_3FR"
                    Try
                        Dim tIFD As IFDTag = mv_IFD.Tag(ExifTag.SubIFDs)
                        If tIFD IsNot Nothing Then
                            Dim iRes As IFD
                            Select Case tIFD.Length
                                Case 0
                                    GoTo NoSubIFD
                                Case 1
                                    iRes = CType(tIFD.Value, IFD)
                                Case Else
                                    iRes = CType(tIFD.Value, IFD())(0)
                            End Select
                            Try
                                Return CType(iRes.Tag(ExifTag.ImageWidth).Value, Integer)
                            Finally
                                ' The Finally blocks only clear locals. The return value has
                                ' already been computed when they run.
                                tIFD = Nothing
                                iRes = Nothing
                            End Try
                        End If
NoSubIFD:
                        tIFD = mv_IFD.Tag(ExifTag.RawInfo)
                        If tIFD IsNot Nothing Then
                            Dim bData() As Byte = CType(tIFD.Value, Byte())
                            Try
                                ' Three big-endian 16-bit values are read at byte offsets 80, 88
                                ' and 92, and the second and third are subtracted from the first.
                                ' For example, bytes 0x10 0x00, 0x00 0x20 and 0x00 0x10 give 4096
                                ' - 32 - 16 = 4048.
                                Return (CInt(bData(80)) << 8 Or bData(81)) - (CInt(bData(88)) << 8 Or bData(89)) - (CInt(bData(92)) << 8 Or bData(93))
                            Finally
                                bData = Nothing
                            End Try
                        End If
                    Catch ex As Exception
                    End Try
                Case "CZero_CT0"
                    ' The reported width follows the orientation. Normal and 180-degree rotation
                    ' read ImageWidth, while 90 and 270 degrees read ImageHeight, because the
                    ' sides swap. Mirrored orientations and any other value give 0.
                    Select Case Orientation
                        Case TiffOrientation.Normal, TiffOrientation.Rotate180
                            If mv_IFD.TagExists(ExifTag.SubIFDs) Then
                                Dim tIFD As IFDTag = mv_IFD.Tag(ExifTag.SubIFDs)
                                Dim iRes As IFD = Nothing
                                If tIFD.Length = 1 Then
                                    iRes = CType(tIFD.Value, IFD)
                                    If iRes.TagExists(ExifTag.ImageWidth) Then
                                        Try
                                            Return CType(iRes.Tag(ExifTag.ImageWidth).Value, Integer)
                                        Catch
                                        End Try
                                    End If
                                ElseIf tIFD.Length > 0 Then
                                    ' With several SubIFDs, the largest readable value wins. For
                                    ' example, 160, 4000 and 640 give 4000. Unreadable entries are
                                    ' skipped, and if no entry yields more than 0, the root tag is
                                    ' used.
                                    Dim iMax As Integer = 0
                                    Dim iCur As Integer = 0
                                    For i As Integer = 0 To CInt(tIFD.Length) - 1
                                        Try
                                            iCur = CType(CType(tIFD.Value, IFD())(i).Tag(ExifTag.ImageWidth).Value, Integer)
                                            If iCur > iMax Then
                                                iMax = iCur
                                            End If
                                        Catch ex As Exception
                                        End Try
                                    Next
                                    If iMax > 0 Then
                                        Return iMax
                                    End If
                                End If
                            End If
                            Try
                                Return CType(mv_IFD.Tag(ExifTag.ImageWidth).Value, Integer)
                            Catch ex As Exception
                                Return 0
                            End Try
                        Case TiffOrientation.Rotate90, TiffOrientation.Rotate270
                            If mv_IFD.TagExists(ExifTag.SubIFDs) Then
                                Dim tIFD As IFDTag = mv_IFD.Tag(ExifTag.SubIFDs)
                                Dim iRes As IFD = Nothing
                                If tIFD.Length = 1 Then
                                    iRes = CType(tIFD.Value, IFD)
                                    If iRes.TagExists(ExifTag.ImageHeight) Then
                                        Try
                                            Return CType(iRes.Tag(ExifTag.ImageHeight).Value, Integer)
                                        Catch
                                        End Try
                                    End If
                                ElseIf tIFD.Length > 0 Then
                                    Dim iMax As Integer = 0
                                    Dim iCur As Integer = 0
                                    For i As Integer = 0 To CInt(tIFD.Length) - 1
                                        Try
                                            iCur = CType(CType(tIFD.Value, IFD())(i).Tag(ExifTag.ImageHeight).Value, Integer)
                                            If iCur > iMax Then
                                                iMax = iCur
                                            End If
                                        Catch ex As Exception
                                        End Try
                                    Next
                                    If iMax > 0 Then
                                        Return iMax
                                    End If
                                End If
                            End If
                            Try
                                Return CType(mv_IFD.Tag(ExifTag.ImageHeight).Value, Integer)
                            Catch ex As Exception
                                Return 0
                            End Try
                        Case TiffOrientation.MirrorHorizontal, TiffOrientation.MirrorVertical, TiffOrientation.MirrorHorizontalRotate270, TiffOrientation.MirrorHorizontalRotate90
                            Return 0
                    End Select
                    Return 0
                ' These formats read the second SubIFD. Any failure falls through to the generic
                ' lookup.
                Case "Tiff_TFL"
                    Try
                        Dim iRes As IFD = CType(mv_IFD.Tag(ExifTag.SubIFDs).Value, IFD())(1)
                        Return CType(iRes.Tag(ExifTag.ImageWidth).Value, Integer)
                    Catch ex As Exception
                    End Try
                Case "SSEQ_1SE"
                    Try
                        Dim iRes As IFD = CType(mv_IFD.Tag(ExifTag.SubIFDs).Value, IFD())(1)
                        Return CType(iRes.Tag(ExifTag.ImageWidth).Value, Integer)
                    Catch ex As Exception
                    End Try
            End Select

            ' Baseline, Exif and Raw TIFFs use the root ImageWidth. When that tag is missing and
            ' Compression is 6 (old-style JPEG in TIFF), the size is parsed from the thumbnail
            ' JPEG bytes. EP TIFFs read the image IFD. Any other type, or any exception, gives 0.
            If TypeOf mv_IFD Is IFD Then
                Try
                    Select Case TiffType()
                        Case Tiff.Type.Baseline, Tiff.Type.Exif_Tiff, Tiff.Type.Raw
                            Dim tagWidth As IFDTag = mv_IFD.Tag(ExifTag.ImageWidth)
                            If tagWidth IsNot Nothing Then
                                Return CType(tagWidth.Value, Integer)
                            End If
                            If mv_IFD.TagExists(ExifTag.Compression) AndAlso CType(mv_IFD.Tag(ExifTag.Compression).Value, Integer) = 6 Then
                                Return JPEG.JPEGSizeFromByteArray(mv_IFD.ThumbNail.toArray()).Width
                            End If
                            Return 0
                        Case Tiff.Type.EP_Tiff
                            Return CType(GetImageIFD(Nothing).Tag(ExifTag.ImageWidth).Value, Integer)
                    End Select
                Catch ex As Exception
                    Return 0
                End Try
            End If
            Return 0
        End Function
    End Class

End Namespace
