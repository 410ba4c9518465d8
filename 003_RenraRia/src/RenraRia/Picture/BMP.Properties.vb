Imports System.IO
Imports RenraRia.Picture.ColorProfile
Imports RenraRia.Types

Namespace RenraRia.Picture

    Partial Public Class BMP
        Implements MetaPicture

#If False Then ' repeat: declared in another file of this class
        Public Event ValueChanged As ValueChangedEventHandler
#End If

#Region "Properties"

        Public ReadOnly Property Picture As Bitmap
            Get
                ' This holds the bitmap that whichever branch below returns. Some branches replace
                ' it with a converted bitmap before returning.
                Dim gdi As Bitmap

                ' Without an info header or image data there is nothing to decode, so Nothing is
                ' returned instead of throwing.
                If _InfoHeader Is Nothing OrElse _ImageData Is Nothing Then Return Nothing

                ' The decoder is chosen by compression. Modes not listed fall out of the Select to
                ' the generic GDI+ load at the end.
                Select Case _InfoHeader.CompressionType
                    Case BMP.BitmapCompressionMode.RGB, BMP.BitmapCompressionMode.BitFields, BMP.BitmapCompressionMode.AlphaBitFields
                        Dim buff As Bitmap = DecodeUncompressed()
                        ' The profile is applied only when one is stored and _UseICCProfile is
                        ' set. Otherwise the decoded bitmap is returned as it is.
                        If _ICCData IsNot Nothing AndAlso _UseICCProfile Then
                            ' For 24bpp and 32bpp formats the profile is applied to the bitmap
                            ' itself, and that same object is returned. Other formats go through
                            ' the overload that returns a new bitmap, and the decoded one is
                            ' disposed by the Using.
                            Select Case buff.PixelFormat
                                Case Imaging.PixelFormat.Format24bppRgb, Imaging.PixelFormat.Format32bppArgb, Imaging.PixelFormat.Format32bppPArgb, Imaging.PixelFormat.Format32bppRgb
                                    CMS.ApplyICCProfile(buff, _ICCData, CMS.CMSEnum.LCMSdwFlags.SOFTPROOFING Or CMS.CMSEnum.LCMSdwFlags.HIGHRESPRECALC)
                                    Return buff
                                Case Else
                                    Using buff
                                        ' In this overload a missing profile yields an unchanged
                                        ' copy. A profile or transform that cannot be created
                                        ' yields Nothing, so gdi can be Nothing here.
                                        gdi = CMS.ApplyICCProfile(_ICCData, buff, CMS.CMSEnum.LCMSdwFlags.SOFTPROOFING Or CMS.CMSEnum.LCMSdwFlags.HIGHRESPRECALC)
                                    End Using
                                    Return gdi
                            End Select
                        Else
                            Return buff
                        End If
                    Case BMP.BitmapCompressionMode.RLE4, BMP.BitmapCompressionMode.RLE8
                        ' RLE data is decoded by DecodeCompressed. With a profile, the result
                        ' always goes through the copying overload, and the decoded bitmap is
                        ' disposed.
                        Dim buff As Bitmap = DecodeCompressed()
                        If _ICCData IsNot Nothing AndAlso _UseICCProfile Then
                            Using buff
                                gdi = CMS.ApplyICCProfile(_ICCData, buff, CMS.CMSEnum.LCMSdwFlags.SOFTPROOFING Or CMS.CMSEnum.LCMSdwFlags.HIGHRESPRECALC)
                            End Using
                            Return gdi
                        Else
                            Return buff
                        End If
                    Case BMP.BitmapCompressionMode.JPEG, BMP.BitmapCompressionMode.PNG
                        ' The JPEG or PNG payload stored inside the BMP is decoded by GDI+ itself.
                        ' The Using closes only the source stream; the copy is left open for the
                        ' bitmap.
                        Using s As Stream = _ImageData.Stream
                            s.Position = 0
                            ' The bitmap reads from its stream as long as it lives: it gets a copy that stays open.
                            Dim copy As New MemoryStream()
                            s.CopyTo(copy)
                            copy.Position = 0
                            gdi = CType(Bitmap.FromStream(copy), Bitmap)
                            s.Close()
                        End Using
                        ' The in-place overload is used here with no pixel-format check, unlike
                        ' the RGB branch above.
                        If _ICCData IsNot Nothing AndAlso _UseICCProfile Then CMS.ApplyICCProfile(gdi, _ICCData, CMS.CMSEnum.LCMSdwFlags.SOFTPROOFING Or CMS.CMSEnum.LCMSdwFlags.HIGHRESPRECALC)
                        Return gdi
                    ' CMYK data goes through DecodeUncompressed, and no profile is applied in this
                    ' branch.
                    Case BitmapCompressionMode.CMYK
                        gdi = DecodeUncompressed()
                        Return gdi
                    ' For CMYK RLE the whole file from Data(), not just the pixel data, is handed
                    ' to GDI+ with embedded colour management on. Any exception during the load
                    ' returns Nothing.
                    Case BMP.BitmapCompressionMode.CMYKRLE4, BMP.BitmapCompressionMode.CMYKRLE8
                        Dim bp As Bitmap
                        Try
                            Using s As Stream = Data().Stream
                                s.Position = 0
                                Dim copy As New MemoryStream() ' a copy that stays open, as for JPEG and PNG above
                                s.CopyTo(copy)
                                copy.Position = 0
                                bp = New Bitmap(copy, True)
                                s.Close()
                            End Using
                        Catch e As Exception
                            Return Nothing
                        End Try
                        ' A 32bppRgb result is redrawn into 24bpp with the same resolution before
                        ' the profile step. The 32bpp original is then disposed.
                        If bp.PixelFormat = Imaging.PixelFormat.Format32bppRgb Then
                            Dim rgbConvert As New Bitmap(bp.Width, bp.Height, Imaging.PixelFormat.Format24bppRgb)
                            rgbConvert.SetResolution(bp.HorizontalResolution, bp.VerticalResolution)
                            Dim area As Rectangle = New Rectangle(Point.Empty, bp.Size)
                            Using grDest As Graphics = Drawing.Graphics.FromImage(rgbConvert)
                                grDest.DrawImage(bp, area, area, GraphicsUnit.Pixel)
                            End Using
                            bp.Dispose()
                            If _ICCData IsNot Nothing AndAlso _UseICCProfile Then CMS.ApplyICCProfile(rgbConvert, _ICCData, CMS.CMSEnum.LCMSdwFlags.SOFTPROOFING Or CMS.CMSEnum.LCMSdwFlags.HIGHRESPRECALC)
                            Return rgbConvert
                        Else
                            If _UseICCProfile Then CMS.ApplyICCProfile(bp, _ICCData, CMS.CMSEnum.LCMSdwFlags.SOFTPROOFING Or CMS.CMSEnum.LCMSdwFlags.HIGHRESPRECALC)
                            Return bp
                        End If
                End Select

                ' This is the fallback for compression modes no Case handles. GDI+ parses the
                ' whole file with its own colour management off, because the profile is applied
                ' below.
                Using s As Stream = Data.Stream
                    s.Position = 0
                    Dim copy As New MemoryStream() ' a copy that stays open, as for JPEG and PNG above
                    s.CopyTo(copy)
                    copy.Position = 0
                    gdi = New Bitmap(copy, False)
                    s.Close()
                End Using
                ' The same 32bppRgb-to-24bpp redraw as the CMYK RLE branch is done here. So the
                ' ICC Select below only ever sees gdi when it is not 32bppRgb.
                If gdi.PixelFormat = Imaging.PixelFormat.Format32bppRgb Then
                    Dim rgbConvert As New Bitmap(gdi.Width, gdi.Height, Imaging.PixelFormat.Format24bppRgb)
                    rgbConvert.SetResolution(gdi.HorizontalResolution, gdi.VerticalResolution)
                    Dim area As Rectangle = New Rectangle(Point.Empty, gdi.Size)
                    Using grDest As Graphics = Drawing.Graphics.FromImage(rgbConvert)
                        grDest.DrawImage(gdi, area, area, GraphicsUnit.Pixel)
                    End Using
                    gdi.Dispose()
                    If _UseICCProfile Then CMS.ApplyICCProfile(rgbConvert, _ICCData, CMS.CMSEnum.LCMSdwFlags.SOFTPROOFING Or CMS.CMSEnum.LCMSdwFlags.HIGHRESPRECALC)
                    Return rgbConvert
                End If
                If _ICCData IsNot Nothing AndAlso _UseICCProfile Then
                    Select Case gdi.PixelFormat
                        Case Imaging.PixelFormat.Format24bppRgb, Imaging.PixelFormat.Format32bppPArgb, Imaging.PixelFormat.Format32bppArgb
                            CMS.ApplyICCProfile(gdi, _ICCData, CMS.CMSEnum.LCMSdwFlags.SOFTPROOFING Or CMS.CMSEnum.LCMSdwFlags.HIGHRESPRECALC)
                            Return gdi
                        Case Else
                            ' Using captures the original bitmap when it is entered. Reassigning
                            ' gdi inside the block still disposes the original, not the converted
                            ' result that is returned.
                            Using gdi
                                gdi = CMS.ApplyICCProfile(_ICCData, gdi, CMS.CMSEnum.LCMSdwFlags.SOFTPROOFING Or CMS.CMSEnum.LCMSdwFlags.HIGHRESPRECALC)
                            End Using
                            Return gdi
                    End Select
                End If
                Return gdi
            End Get
        End Property

        ''' <summary>
        ''' Setting this property encodes the bitmap with the compression given by Type, which
        ''' defaults to RGB. For the four encoder-based modes the encoder's Boolean result is stored
        ''' in _Init and reported by Init. The JPEG and PNG branches build their headers here
        ''' instead.
        ''' </summary>
        Public WriteOnly Property Picture(Optional Type As BitmapCompressionMode = BitmapCompressionMode.RGB) As Bitmap
            Set
                Select Case Type
                    Case BMP.BitmapCompressionMode.RGB
                        Select Case Value.PixelFormat
                            ' 32bpp inputs are copied into a 24bpp bitmap using SourceCopy, so
                            ' alpha is dropped rather than blended. The resolution is carried over
                            ' first.
                            Case Imaging.PixelFormat.Format32bppArgb, Imaging.PixelFormat.Format32bppPArgb, Imaging.PixelFormat.Format32bppRgb
                                Dim buff As New Bitmap(Value.Width, Value.Height, Imaging.PixelFormat.Format24bppRgb)
                                buff.SetResolution(Value.HorizontalResolution, Value.VerticalResolution)
                                Dim area As New Rectangle(Point.Empty, buff.Size)
                                Using grSrc As Graphics = Drawing.Graphics.FromImage(buff)
                                    With grSrc
                                        .CompositingMode = Drawing2D.CompositingMode.SourceCopy
                                        .CompositingQuality = Drawing2D.CompositingQuality.HighQuality
                                        .DrawImageUnscaledAndClipped(Value, area)
                                    End With
                                End Using
                                _Init = EncodeUncompressed(buff)
                                buff.Dispose()
                            ' Every other format, including indexed ones, is passed to the encoder
                            ' unchanged.
                            Case Else
                                _Init = EncodeUncompressed(Value)
                        End Select
                    Case BMP.BitmapCompressionMode.BitFields
                        Select Case Value.PixelFormat
                            ' BitFields keeps 32bpp ARGB and PARGB as they are. Anything else is
                            ' redrawn into 16bpp 5-6-5 before encoding.
                            Case Imaging.PixelFormat.Format32bppArgb, Imaging.PixelFormat.Format32bppPArgb
                                _Init = EncodeUncompressed(Value)
                            Case Else
                                Dim buff As New Bitmap(Value.Width, Value.Height, Imaging.PixelFormat.Format16bppRgb565)
                                buff.SetResolution(Value.HorizontalResolution, Value.VerticalResolution)
                                Dim area As New Rectangle(Point.Empty, buff.Size)
                                Using grDest As Graphics = Drawing.Graphics.FromImage(buff)
                                    grDest.DrawImage(Value, area, area, GraphicsUnit.Pixel)
                                End Using
                                _Init = EncodeUncompressed(buff)
                                buff.Dispose()
                        End Select
                    ' AlphaBitFields keeps 32bpp ARGB and PARGB. Anything else is redrawn into
                    ' 32bpp PARGB so that an alpha channel exists.
                    Case BMP.BitmapCompressionMode.AlphaBitFields
                        Select Case Value.PixelFormat
                            Case Imaging.PixelFormat.Format32bppArgb, Imaging.PixelFormat.Format32bppPArgb
                                _Init = EncodeUncompressed(Value)
                            Case Else
                                Dim buff As New Bitmap(Value.Width, Value.Height, Imaging.PixelFormat.Format32bppPArgb)
                                buff.SetResolution(Value.HorizontalResolution, Value.VerticalResolution)
                                Dim area As New Rectangle(Point.Empty, buff.Size)
                                Using grDest As Graphics = Drawing.Graphics.FromImage(buff)
                                    grDest.DrawImage(Value, area, area, GraphicsUnit.Pixel)
                                End Using
                                _Init = EncodeUncompressed(buff)
                                buff.Dispose()
                        End Select
                    Case BMP.BitmapCompressionMode.RLE4, BMP.BitmapCompressionMode.RLE8
                        ' The RLE encoder receives the bitmap in whatever format it has. No
                        ' conversion is done here.
                        _Init = EncodeCompressed(Value)
                    Case BitmapCompressionMode.JPEG
                        ' The JPEG encoder uses the current JPEGQuality and JPEGSubsampling, and
                        ' its bytes become the stored image data.
                        Dim JPG As New JPEG(Value, JPEGQuality, JPEGSubsampling, True)
                        _ImageData = JPG.Data
                        Dim xRes, yRes As Integer
                        ' The header needs pixels per metre. Without a stored DPI, dots per inch
                        ' are divided by 0.0254, so 96 dpi gives about 3780. A stored DPI is first
                        ' converted to dots per cm, which changes _DPI itself, and then multiplied
                        ' by 100, so 37.8 gives 3780.
                        If _DPI Is Nothing Then
                            xRes = CInt(Value.HorizontalResolution / 0.0254)
                            yRes = CInt(Value.VerticalResolution / 0.0254)
                        Else
                            _DPI.ConvertTo(DPIUnit.DPCM)
                            xRes = CInt(_DPI.XResolution.ToDouble * 100)
                            yRes = CInt(_DPI.YResolution.ToDouble * 100)
                        End If
                        ' A negative height marks rows stored top-down in a BMP header. Bits per
                        ' pixel is fixed at 24 for JPEG.
                        _InfoHeader = New BitmapInfoHeaderV4 With {.BitmapPlanes = 1, .BitsPerPixel = 24, .ImageWidth = JPG.Width, .ImageHeight = -JPG.Height, .Compression = BMP.BitmapCompressionMode.JPEG, .ImageSize = _ImageData.Count, .XPixelPerMeter = xRes, .YPixelPerMeter = yRes}
                        _FileHeader = New FileHeader
                        ' FileSize is the info header size plus the 14-byte file header plus the
                        ' data length, and Offset is the two header sizes alone. For example, if
                        ' DefaultSize is 108 and there are 5000 data bytes, FileSize is 5122 and
                        ' Offset is 122.
                        _FileHeader.FileSize = CInt(_InfoHeader.DefaultSize + 14UL + _ImageData.Count)
                        _FileHeader.Offset = CInt(_InfoHeader.DefaultSize + 14UL)
                    Case BitmapCompressionMode.PNG
                        ' The PNG branch works like JPEG, except that bits per pixel comes from
                        ' the encoded PNG rather than being fixed at 24.
                        Dim Img As New PNG(Value)
                        _ImageData = Img.Data
                        Dim xRes, yRes As Integer
                        If _DPI Is Nothing Then
                            xRes = CInt(Value.HorizontalResolution / 0.0254)
                            yRes = CInt(Value.VerticalResolution / 0.0254)
                        Else
                            _DPI.ConvertTo(DPIUnit.DPCM)
                            xRes = CInt(_DPI.XResolution.ToDouble * 100)
                            yRes = CInt(_DPI.YResolution.ToDouble * 100)
                        End If
                        _InfoHeader = New BitmapInfoHeaderV4 With {.BitmapPlanes = 1, .BitsPerPixel = CUShort(Img.BitsPerPixel), .ImageWidth = Img.Width, .ImageHeight = -Img.Height, .Compression = BMP.BitmapCompressionMode.PNG, .ImageSize = _ImageData.Count, .XPixelPerMeter = xRes, .YPixelPerMeter = yRes}
                        _FileHeader = New FileHeader
                        _FileHeader.FileSize = CInt(_InfoHeader.DefaultSize + 14UL + _ImageData.Count)
                        _FileHeader.Offset = CInt(_InfoHeader.DefaultSize + 14UL)
                End Select
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Flags accumulate by Or. DataChanged is raised only on the change from no flags to some
        ''' flags, while ValueChanged is raised on every call.
        ''' </summary>
        Protected Sub MarkDirty(ByVal Type As DirtyFlags)
            If _Dirty = DirtyFlags.None Then
                _Dirty = _Dirty Or Type
                RaiseEvent ValueChanged(Me)
                RaiseEvent DataChanged(Me)
            Else
                _Dirty = _Dirty Or Type
                RaiseEvent ValueChanged(Me)
            End If
        End Sub

        ''' <summary>
        ''' The result is _Init, which the encoder-based modes of the Picture setter assign.
        ''' </summary>
        Public Function Init() As Boolean Implements MetaPicture.Init
            Return _Init
        End Function

#Region "CommonProperties"

        ''' <summary>
        ''' BMP holds no comments. Reading always gives Nothing and writing throws.
        ''' </summary>
        Public Property Comment(ByVal key As CommentType) As String
            Get
                Return Nothing
            End Get
            Set
                Throw New NotSupportedException
            End Set
        End Property

        ''' <summary>
        ''' The value is built lazily on the first read and then cached, so later header changes do
        ''' not alter it. Without a header, or with a core header, the default is 96 DPI. Otherwise
        ''' pixels per metre become a fraction over 100 in dots per cm, so 3780 gives 37.8.
        ''' </summary>
        Public Property DPI As DPI Implements MetaPicture.DPI
            Get
                If _DPI Is Nothing Then
                    _DPI = New DPI
                    If _InfoHeader Is Nothing Then
                        _DPI.XResolution = New Bruch_UINT(96.0) : _DPI.YResolution = New Bruch_UINT(96.0) : _DPI.Unit = DPIUnit.DPI
                    Else
                        Select Case _InfoHeader.Type
                            Case BitmapInfoHeaderCore.InfoType.Core
                                _DPI.XResolution = New Bruch_UINT(96.0) : _DPI.YResolution = New Bruch_UINT(96.0) : _DPI.Unit = DPIUnit.DPI
                            Case Else
                                With DirectCast(_InfoHeader, BitmapInfoHeader)
                                    Select Case .XPixelPerMeter
                                        Case 0
                                            ' Only when both axes are 0 is the default of 96 DPI
                                            ' used. A zero X with a non-zero Y keeps the stored
                                            ' values, X included.
                                            If .YPixelPerMeter = 0 Then _DPI.XResolution = New Bruch_UINT(96.0) : _DPI.YResolution = New Bruch_UINT(96.0) : _DPI.Unit = DPIUnit.DPI Else _DPI.XResolution = New Bruch_UINT(CUInt(.XPixelPerMeter), 100) : _DPI.YResolution = New Bruch_UINT(CUInt(.YPixelPerMeter), 100) : _DPI.Unit = DPIUnit.DPCM
                                        Case Else
                                            _DPI.XResolution = New Bruch_UINT(CUInt(.XPixelPerMeter), 100) : _DPI.YResolution = New Bruch_UINT(CUInt(.YPixelPerMeter), 100) : _DPI.Unit = DPIUnit.DPCM
                                    End Select
                                End With
                        End Select
                    End If
                End If
                Return _DPI
            End Get
            Set(value As DPI)
                ' Nothing is ignored. A clone is stored, so later changes to the caller's object
                ' do not reach this image.
                If value IsNot Nothing Then
                    _DPI = value.Clone
                    MarkDirty(DirtyFlags.DPI)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Exif, IPTC and XMP are never held by this type, so these always report False.
        ''' </summary>
        Public Function HasExif() As Boolean Implements MetaPicture.HasExif
            Return False
        End Function

        Public Function HasICC() As Boolean
            Return If(_ICCData Is Nothing, False, True)
        End Function

        Public Function HasIPTC() As Boolean Implements MetaPicture.HasIPTC
            Return False
        End Function

        Public Function HasXMP() As Boolean Implements MetaPicture.HasXMP
            Return False
        End Function

        Public Property ICCData As Binary
            Get
                Return _ICCData
            End Get
            Set(value As Binary)
                _ICCData = value
                ' When the profile is removed from a V5 header, the colour space is reset to
                ' calibrated RGB and the profile offset and size are cleared. That keeps the
                ' header from describing a profile that no longer exists.
                If value Is Nothing AndAlso TypeOf _InfoHeader Is BitmapInfoHeaderV5 Then
                    With DirectCast(_InfoHeader, BitmapInfoHeaderV5)
                        .ColorSpaceType = BitmapInfoHeaderCore.eColorSpaceType.Calibrated_RGB
                        .ICCProfileOffset = 0
                        .ICCProfileSize = 0
                    End With
                End If
                ' The ICC flag is marked on every set, even when the same value is assigned again.
                MarkDirty(DirtyFlags.ICC)
            End Set
        End Property

        ''' <summary>
        ''' The getter always returns Nothing and the setter discards its value.
        ''' </summary>
        Public Property IPTCData As Binary Implements MetaPicture.IPTCData
            Get
                Return Nothing
            End Get
            Set(value As Binary)
            End Set
        End Property

        ''' <summary>
        ''' Reads always give Normal, and any write throws.
        ''' </summary>
        Public Property Orientation As TiffOrientation
            Get
                Return TiffOrientation.Normal
            End Get
            Set
                Throw New NotSupportedException
            End Set
        End Property

        Public Function Width() As Integer Implements MetaPicture.Width
            ' Returning Nothing from an Integer function gives 0, so a missing header reads as
            ' width 0. Height below behaves the same way.
            If _InfoHeader Is Nothing Then Return Nothing
            Return _InfoHeader.Width
        End Function

        Public Function Height() As Integer Implements MetaPicture.Height
            If _InfoHeader Is Nothing Then Return Nothing
            Return _InfoHeader.Height
        End Function

#End Region

    End Class

End Namespace
