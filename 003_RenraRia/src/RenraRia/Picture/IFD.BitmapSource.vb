' Converts one TIFF/Exif image directory into a WPF BitmapSource, choosing a decoding path from
' its Compression tag. Old-style JPEG is decoded from the embedded thumbnail or else from the
' strip data. New-style JPEG strips reuse that strip path, but only for three 8-bit samples. Tiled
' JPEG is painted tile by tile onto a GDI+ bitmap whose pixels are then copied. Every other
' compression is written into a temporary single-page Tiff for the WPF TIFF decoder. The file also
' deep-copies a directory into another container and declares resource indices.
Imports System.Windows
Imports Imaging = System.Windows.Media.Imaging

Namespace RenraRia.Picture
Partial Public Class IFD
    Implements UNI_IFD, RenraRia.Localization.ILocalizationResource

    Public Function BitmapSource() As Imaging.BitmapSource
        ' A directory without a Compression tag fails the check below and ends at the final Return
        ' Nothing.
        Dim m As IFDTag = (Tag(ExifTag.Compression))
        Dim n As IFDTag = TryCast(m, IFDTag)
        If n IsNot Nothing Then
            ' Values other than the three JPEG variants, including uncompressed data, go to Case
            ' Else.
            Select Case CType(m.Value, TIFF_Compression)
                Case TIFF_Compression.JPEG_old
                    ' The thumbnail is preferred, and every branch inside returns, so strips are
                    ' decoded only when no thumbnail exists.
                    If ThumbNailExists() Then
                        ' When profiles are enabled and ICC data is present, the decoder ignores
                        ' any embedded profile and ICCData is applied explicitly afterwards.
                        If Root.UseICCProfile AndAlso ICCExists() Then
                            Using Stream As New IO.MemoryStream(ThumbNail.getByteArray(-1, -1), False)
                                Stream.Position = 0
                                ' BitmapCacheOption.OnLoad makes the decoder read all pixels
                                ' during construction, so the frame stays usable after the stream
                                ' is closed and disposed.
                                Dim decoder As New Imaging.JpegBitmapDecoder(Stream, Imaging.BitmapCreateOptions.PreservePixelFormat Or Imaging.BitmapCreateOptions.IgnoreColorProfile, Imaging.BitmapCacheOption.OnLoad)
                                Dim DD As Imaging.BitmapSource = decoder.Frames(0)
                                ' If ApplyICCProfile returns Nothing, the uncorrected frame DD is
                                ' returned instead.
                                Dim Result As Imaging.BitmapSource = ColorProfile.CMS.ApplyICCProfile(DD, ICCData, CType(17408, ColorProfile.CMS.CMSEnum.LCMSdwFlags), False, False)
                                Stream.Close()
                                If Result IsNot Nothing Then
                                    Return Result
                                End If
                                Return DD
                            End Using
                        ElseIf Root.UseICCProfile Then
                            Using Stream As New IO.MemoryStream(ThumbNail.getByteArray(-1, -1), False)
                                Stream.Position = 0
                                Dim decoder As New Imaging.JpegBitmapDecoder(Stream, Imaging.BitmapCreateOptions.PreservePixelFormat, Imaging.BitmapCacheOption.OnLoad)
                                Dim DD As Imaging.BitmapSource = decoder.Frames(0)
                                Stream.Close()
                                Return DD
                            End Using
                        Else
                            Using Stream As New IO.MemoryStream(ThumbNail.getByteArray(-1, -1), False)
                                Stream.Position = 0
                                Dim decoder As New Imaging.JpegBitmapDecoder(Stream, Imaging.BitmapCreateOptions.PreservePixelFormat Or Imaging.BitmapCreateOptions.IgnoreColorProfile, Imaging.BitmapCacheOption.OnLoad)
                                Dim DD As Imaging.BitmapSource = decoder.Frames(0)
                                Stream.Close()
                                Return DD
                            End Using
                        End If
                    End If
                    If mv_Strips.Length > 0 Then
' The JPEG_new case also jumps to this label, so both cases share this strip decoding.
DecodeStrips:
                        With GetStripData()
                            Using Stream As New IO.MemoryStream(.getByteArray(-1, -1), False)
                                Stream.Position = 0
                                Dim dcf As Imaging.BitmapCreateOptions
                                ' IgnoreColorProfile is set only when ICCData will be applied
                                ' explicitly. Otherwise the decoder keeps any embedded profile,
                                ' which differs from the thumbnail branch when profiles are
                                ' disabled.
                                If Root.UseICCProfile AndAlso ICCExists() Then
                                    dcf = Imaging.BitmapCreateOptions.PreservePixelFormat Or Imaging.BitmapCreateOptions.IgnoreColorProfile
                                Else
                                    dcf = Imaging.BitmapCreateOptions.PreservePixelFormat
                                End If
                                Dim decoder As New Imaging.JpegBitmapDecoder(Stream, dcf, Imaging.BitmapCacheOption.OnLoad)
                                Dim DD As Imaging.BitmapSource = decoder.Frames(0)
                                Stream.Close()
                                If Root.UseICCProfile AndAlso ICCExists() Then
                                    Dim Result As Imaging.BitmapSource = ColorProfile.CMS.ApplyICCProfile(DD, ICCData, CType(17408, ColorProfile.CMS.CMSEnum.LCMSdwFlags), False, False)
                                    If Result IsNot Nothing Then
                                        Return Result
                                    End If
                                End If
                                Return DD
                            End Using
                        End With
                    End If
                    ' Reached only when there is neither a thumbnail nor any strip, giving
                    ' Nothing.
                    Exit Select
                Case TIFF_Compression.JPEG_new
                    If mv_Strips.Length > 0 Then
                        m = (Tag(ExifTag.BitsPerSample))
                        Dim cs As IFDTag = m
                        ' Requires exactly three BitsPerSample values with the first equal to 8,
                        ' as in 8,8,8. A single 8 or a 16-bit first sample skips decoding and
                        ' gives Nothing, and only the first element is checked.
                        If cs IsNot Nothing AndAlso m.Length() = 3 AndAlso CInt(CType(m.Value, Array).GetValue(0)) = 8 Then
                            GoTo DecodeStrips
                        End If
                    End If
                    Exit Select
                Case TIFF_Compression.JPEG
                    If mv_Tiles.Length > 0 Then
                        m = (Tag(ExifTag.BitsPerSample))
                        Dim cs As IFDTag = m
                        If cs IsNot Nothing AndAlso m.Length() = 3 AndAlso CInt(CType(m.Value, Array).GetValue(0)) = 8 Then
                            Dim TW As Integer = CInt(Tag(ExifTag.TileWidth).Value)
                            Dim TH As Integer = CInt(Tag(ExifTag.TileLength).Value)
                            Dim W As Integer = CInt(Tag(ExifTag.ImageWidth).Value)
                            Dim H As Integer = CInt(Tag(ExifTag.ImageLength).Value)
                            Dim T As System.Drawing.Bitmap
                            Try
                                ' The canvas is the full image size at 24 bits per pixel, and each
                                ' tile is painted onto it at its own position.
                                T = New System.Drawing.Bitmap(W, H, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
                                Using G As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(T)
                                    Dim X As Integer = 0
                                    Dim Y As Integer = 0
                                    Dim Rectangle As New System.Drawing.Rectangle(0, 0, TW, TH)
                                    Dim Rectangle2 As New System.Drawing.Rectangle(0, 0, TW, TH)
                                    ' Tiles are laid out row by row. With W=1000 and TW=256, tiles
                                    ' land at X 0, 256, 512 and 768. After the fourth, X=1024 is
                                    ' at least 1000, so the next tile starts a new row at Y=256.
                                    ' Edge tiles that overhang the canvas are clipped.
                                    For I As Integer = 0 To mv_Tiles.Length - 1
                                        ' The second argument controls embedded colour management,
                                        ' so tile profiles are honoured only when
                                        ' Root.UseICCProfile is set.
                                        Using K As System.Drawing.Bitmap = CType(System.Drawing.Bitmap.FromStream(mv_Tiles(I).Stream(), Root.UseICCProfile), System.Drawing.Bitmap)
                                            G.DrawImageUnscaled(K, X, Y)
                                        End Using
                                        X += TW
                                        If X >= W Then
                                            Y += TH
                                            X = 0
                                        End If
                                        Rectangle2.X = X
                                        Rectangle2.Y = Y
                                    Next
                                End Using
                                Dim TBitLock As System.Drawing.Imaging.BitmapData = Nothing
                                Try
                                    ' Format24bppRgb stores bytes in blue, green, red order, which
                                    ' is why Bgr24 is passed to BitmapSource.Create.
                                    TBitLock = T.LockBits(New System.Drawing.Rectangle(0, 0, W, H), System.Drawing.Imaging.ImageLockMode.[ReadOnly], T.PixelFormat)
                                    ' BitmapSource.Create copies the buffer, so T can be unlocked
                                    ' and disposed in Finally. Stride is padded to a multiple of 4
                                    ' bytes: W=1001 gives 3003 bytes, rounded up to 3004. Math.Abs
                                    ' guards against a negative stride.
                                    Return Imaging.BitmapSource.Create(W, H, CDbl(T.HorizontalResolution), CDbl(T.VerticalResolution), Media.PixelFormats.Bgr24, Nothing, TBitLock.Scan0, Math.Abs(TBitLock.Stride * TBitLock.Height), TBitLock.Stride)
                                Catch ex As Exception
                                    Return Nothing
                                Finally
                                    ' Unlocking must happen before Dispose, and only when LockBits
                                    ' succeeded.
                                    If TBitLock IsNot Nothing Then
                                        T.UnlockBits(TBitLock)
                                    End If
                                    T.Dispose()
                                End Try
                            Catch ex As Exception
                                Return Nothing
                            End Try
                        End If
                    End If
                    Exit Select
                Case Else
                    Try
                        Dim tempTiff As New Tiff
                        Dim ByteOrder As String
                        ' A byte order stored on this directory takes precedence, and the value
                        ' from ByteOrder() is used only when that is empty.
                        If String.IsNullOrEmpty(mv_LocalByteOrder) Then
                            ByteOrder = Me.ByteOrder()
                        Else
                            ByteOrder = mv_LocalByteOrder
                        End If
                        ' This directory becomes the root page of a new in-memory Tiff, so its
                        ' tags are serialised into a standalone file.
                        tempTiff.ReplaceRootIFD(Me, ByteOrder)
                        ' NewSubFileType 0 marks the page as a full-resolution image. Removing
                        ' SubIFDs keeps child directories out of the temporary file.
                        tempTiff.Page(0).TagAdd(ExifTag.NewSubFileType, 0, TIFF_IFDType.Unknown)
                        tempTiff.Page(0).TagDelete(ExifTag.SubIFDs)
                        Using TempStream As System.IO.Stream = tempTiff.Data().Stream()
                            Try
                                Dim tOptions As Imaging.BitmapCreateOptions = Imaging.BitmapCreateOptions.PreservePixelFormat
                                ' Unlike the JPEG paths, colour management here is left entirely
                                ' to the TIFF decoder.
                                If Not Root.UseICCProfile Then tOptions = tOptions Or Imaging.BitmapCreateOptions.IgnoreColorProfile
                                Dim decoder As New Imaging.TiffBitmapDecoder(TempStream, tOptions, Imaging.BitmapCacheOption.OnLoad)
                                Dim DD As Imaging.BitmapSource = decoder.Frames(0)
                                Return DD
                            Catch ex As Exception
                                Return Nothing
                            Finally
                                tempTiff = Nothing
                                TempStream.Close()
                            End Try
                        End Using
                    Catch
                        ' Any failure while building or serialising the temporary Tiff yields
                        ' Nothing rather than an exception.
                        Return Nothing
                    End Try
            End Select
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the instance itself; the brackets are needed because Me is a keyword.
    ''' </summary>
    Public ReadOnly Property [Me] As IFD
        Get
            Return Me
        End Get
    End Property

#Region "IFD Clone"

    ''' <summary>
    ''' Copies this directory under the new root NewRoot and the parent NewParent. Tags, strips, tiles and the
    ''' thumbnail are rebuilt from their bytes as new Binary objects.
    ''' </summary>
    Public Function Clone(ByVal NewRoot As TiffContainer, ByVal NewParent As Object) As IFD
        ' Root and Parent are assigned before any tag is added, so the clone belongs to the new
        ' container from the start.
        Dim Result As New IFD
        Result.Root = NewRoot
        Result.Parent = NewParent
        Dim I As Integer
        For I = 0 To Me.mv_Tags.GetUpperBound(0)
            ' Each tag is cloned and added through TagAdd rather than by copying the array
            ' directly.
            Result.TagAdd(DirectCast(Me.mv_Tags(I).Clone(), IFDTag))
        Next
        If Me.mv_Strips IsNot Nothing Then
            ' The new arrays get the same upper bound as the source, so strip and tile indices
            ' match one to one.
            ReDim Result.mv_Strips(Me.mv_Strips.GetUpperBound(0))
            For I = 0 To Me.mv_Strips.GetUpperBound(0)
                With Me.mv_Strips(I)
                    Result.mv_Strips(I) = New Binary(.getByteArray(-1, -1), .ByteOrder, .Name, BinaryCharSet.Default, -1)
                End With
            Next
        End If
        If Me.mv_Tiles IsNot Nothing Then
            Dim Z As Binary() = Me.mv_Tiles
            ReDim Result.mv_Tiles(Z.GetUpperBound(0))
            For I = 0 To Me.mv_Tiles.GetUpperBound(0)
                With Me.mv_Tiles(I)
                    Result.mv_Tiles(I) = New Binary(.getByteArray(-1, -1), .ByteOrder, .Name, BinaryCharSet.Default, -1)
                End With
            Next
        End If
        ' The remaining fields, including mv_ID and the recorded offsets, are copied unchanged, so
        ' the clone reports the source's positions until it is written again.
        Result.mv_ColsPerTile = Me.mv_ColsPerTile
        Result.mv_ID = Me.mv_ID
        Result.mv_IFDStart = Me.mv_IFDStart
        Result.mv_IsMakerNotes = Me.mv_IsMakerNotes
        If Me.mv_JPEGThumbnail IsNot Nothing Then
            Result.mv_JPEGThumbnail = New Binary(Me.mv_JPEGThumbnail.getByteArray(-1, -1), Me.mv_JPEGThumbnail.ByteOrder, Me.mv_JPEGThumbnail.Name, CType(1, BinaryCharSet), -1)
        End If
        Result.mv_LocalByteOrder = Me.mv_LocalByteOrder
        Result.mv_MakerNotesAbsolutOffset = Me.mv_MakerNotesAbsolutOffset
        Result.mv_MakerNotesOffset = Me.mv_MakerNotesOffset
        Result.mv_Name = Me.mv_Name
        Result.mv_RowsPerStrip = Me.mv_RowsPerStrip
        Result.mv_RowsPerTile = Me.mv_RowsPerTile
        Return Result
    End Function

#End Region

    ''' <summary>
    ''' Members take the values 0 to 9 in declaration order, so inserting or reordering one shifts
    ''' every later value.
    ''' </summary>
    Public Enum ResourceIndex As Integer
        ParentNotValid
        ErrorEntryCount
        Broken
        StorageViolationEntry
        TagSizeBiggerFile
        NextIFDInvalidAddress
        TagNoNotKnown
        IncorrectDataTypePassed
        Type
        Invalid
    End Enum

End Class
End Namespace
