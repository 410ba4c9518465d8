' Reports the pixel depth of a TIFF page, the GDI+ pixel formats and the metadata features this
' class offers, and compares autofocus areas. BitsPerPixel checks the page index against Pages()
' and then reads the BitsPerSample tag from that page's IFD, which it gets through Page().
' SupportedFeatures and PreferredImageSupport return fixed flag sets. The nested AFData structure
' compares autofocus areas by center, size and active state.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports RenraRia.Picture.ExifTag
Imports RenraRia.Picture.GPSTag
Namespace RenraRia.Picture
<DebuggerDisplay("Tiff({mv_IDName}): ID={mv_IDNumber}, ByteOrder={mv_ByteOrder}, Pages={Pages}")>
Partial Public Class Tiff
    Inherits TiffContainer
    Implements MetaPicture, UNI_Tiff
    ''' <summary>
    ''' Returns 0 when the page index is out of range, when the BitsPerSample tag is empty, or when
    ''' the page has neither BitsPerSample nor JpegIFOffset.
    ''' </summary>
    Public Overloads Function BitsPerPixel(ByVal Page As Integer) As Integer Implements MetaPicture.BitsPerPixel
        ' The negative check must come before the CUInt conversion below, because CUInt throws an
        ' OverflowException on a negative value.
        If Page < 0 Then Return 0
        If Page >= Pages() Then Return 0
        Dim dFrame As IFD = Me.Page(CUInt(Page))
        If dFrame.TagExists(ExifTag.BitsPerSample) Then
            Dim tmpTag As IFDTag = dFrame.Tag(ExifTag.BitsPerSample)
            Dim lngth As ULong = tmpTag.Length
            ' With one component, Value holds a single number, so the bit size is that number
            ' unchanged.
            If lngth = 1 Then
                '1 pixel component bit size
                Dim A As Object = tmpTag.Value
                Return CInt(A)
            Else
                If lngth > 0 Then
                    ' With several components, Value is read as an array and the sizes are added,
                    ' so samples of 8, 8 and 8 give 24, and 8, 8, 8, 8 give 32.
                    Dim t As Array = tmpTag.Value
                    Dim bitsize As Integer = 0
                    For k As Integer = 0 To t.Length - 1
                        bitsize += CInt(t.GetValue(k))
                    Next
                    t = Nothing
                    Return bitsize
                End If
            End If
            tmpTag = Nothing
        Else
            ' When BitsPerSample is absent, a page with a JPEG offset tag is taken to be 24 bits
            ' per pixel.
            If dFrame.TagExists(ExifTag.JpegIFOffset) Then
                Return 24
            End If
        End If
        dFrame = Nothing
        Return 0
    End Function

    ''' <summary>
    ''' Builds a new twelve-entry array on each call, so a caller that changes its copy does not
    ''' change the list other callers get.
    ''' </summary>
    Public Shared Function SupportedPixelFormats() As System.Drawing.Imaging.PixelFormat()
        'GDI+ supports: 1bpp, 4bpp, 8bpp, 16bpp grayscale  (Grayscale uses RGB so 24 or 32bpp), 24bpp, 32bpp ARGB, 2x48bpp, 2x64bpp
        Dim tmpArray(11) As Drawing.Imaging.PixelFormat
        tmpArray(0) = Drawing.Imaging.PixelFormat.Format1bppIndexed
        tmpArray(1) = Drawing.Imaging.PixelFormat.Format4bppIndexed
        tmpArray(2) = Drawing.Imaging.PixelFormat.Format8bppIndexed
        tmpArray(3) = Drawing.Imaging.PixelFormat.Format16bppGrayScale
        tmpArray(4) = Drawing.Imaging.PixelFormat.Format24bppRgb
        tmpArray(5) = Drawing.Imaging.PixelFormat.Format32bppRgb
        tmpArray(6) = Drawing.Imaging.PixelFormat.Format32bppArgb
        tmpArray(7) = Drawing.Imaging.PixelFormat.Format32bppPArgb
        tmpArray(8) = Drawing.Imaging.PixelFormat.Format48bppRgb
        tmpArray(9) = Drawing.Imaging.PixelFormat.Format64bppArgb
        tmpArray(10) = Drawing.Imaging.PixelFormat.Format64bppPArgb
        tmpArray(11) = CType(8207, Drawing.Imaging.PixelFormat)
        Return tmpArray
    End Function
#Region "      meta members"
    ''' <summary>
    ''' Builds the same combination of nine flags on every call, combined in two steps.
    ''' </summary>
    Public Overloads Function SupportedFeatures() As SupportedFeatures Implements MetaPicture.SupportedFeatures
        Dim tmp As SupportedFeatures = RenraRia.Picture.SupportedFeatures.GDIPlus Or
RenraRia.Picture.SupportedFeatures.BitmapSource Or
RenraRia.Picture.SupportedFeatures.DPI Or
RenraRia.Picture.SupportedFeatures.ICC Or
RenraRia.Picture.SupportedFeatures.Exif Or
RenraRia.Picture.SupportedFeatures.IPTCIIM
        tmp = tmp Or
RenraRia.Picture.SupportedFeatures.XMP Or
RenraRia.Picture.SupportedFeatures.Comment Or
RenraRia.Picture.SupportedFeatures.Structure
        Return tmp
    End Function
    ''' <summary>Return what image libaries to support this image format</summary>
    ''' <returns>The prefered image libraries</returns>
    Public Overloads Function PreferredImageSupport() As SupportedFeatures Implements MetaPicture.PreferredImageSupport
        ' Returns only GDIPlus, although SupportedFeatures also reports BitmapSource.
        Return RenraRia.Picture.SupportedFeatures.GDIPlus
    End Function
    ''' <summary>When creating EXIF sub tags, use the EXIF 3 (UTF) tag type?<para/>See http://www.cipa.jp/std/documents/e/DC-008-2012_E.pdf Section 4.6.3</summary>
    ''' <remarks>Only affects tags that support UTF and ASCII EXIF tags. When changing this property, the EXIF data MUST be parsed again to apply the changes.</remarks>
    Public Overrides Property UseEXIF3UTFTagTypes() As Boolean Implements UNI_Tiff.UseEXIF3UTFTagTypes

    ''' <summary>
    ''' Returns True in every case; nothing here depends on the image.
    ''' </summary>
    Private Shared ReadOnly Property IsSupported() As Boolean
        Get
            Return True
        End Get
    End Property
#End Region

    <DebuggerDisplay("AFData({_type}): Pos=({AFCenter.x}; {AFCenter.y}) Size=({AFSize.Width}; {AFSize.Height}), Active={Active}, Preference={Preference}")>
    Partial Public Structure AFData
        ''' <summary>
        ''' Uses only the width of the area, and the height is never consulted.
        ''' </summary>
        Public ReadOnly Property Diameter() As Integer
            Get
                Return AFSize.Width
            End Get
        End Property
        ''' <summary>
        ''' Type and Preference are not compared, so two areas that differ only in those are equal.
        ''' The &lt;&gt; operator below is the exact negation of this one.
        ''' </summary>
        Public Overloads Shared Operator =(af1 As AFData, af2 As AFData) As Boolean
            If af1.AFCenter <> af2.AFCenter Then Return False
            If af1.AFSize <> af2.AFSize Then Return False
            If af1.Active <> af2.Active Then Return False
            Return True
        End Operator
        Public Overloads Shared Operator <>(af1 As AFData, af2 As AFData) As Boolean
            If af1.AFCenter <> af2.AFCenter Then Return True
            If af1.AFSize <> af2.AFSize Then Return True
            If af1.Active <> af2.Active Then Return True
            Return False
        End Operator
        ''' <summary>
        ''' True only when every one of av1's Y, X, width and height is at most av2's, av1 is
        ''' inactive and av2 is active. For example, two areas with the same geometry where only av2
        ''' is active give True, and an active av1 gives False whatever its geometry. For many pairs
        ''' neither &lt; nor &gt; holds.
        ''' </summary>
        Public Overloads Shared Operator <(ByVal av1 As AFData, ByVal av2 As AFData) As Boolean
            If av1.AFCenter.Y <= av2.AFCenter.Y Then
                If av1.AFCenter.X <= av2.AFCenter.X Then
                    If av1.AFSize.Width <= av2.AFSize.Width Then
                        If av1.AFSize.Height <= av2.AFSize.Height Then
                            If Not av1.Active Then
                                If av2.Active Then Return True
                            End If
                        End If
                    End If
                End If
            End If
            Return False
        End Operator
        ''' <summary>
        ''' Mirrors the &lt; operator: av1 must be at least av2 in all four measures, av1 must be
        ''' active and av2 inactive.
        ''' </summary>
        Public Overloads Shared Operator >(ByVal av1 As AFData, ByVal av2 As AFData) As Boolean
            If av1.AFCenter.Y >= av2.AFCenter.Y Then
                If av1.AFCenter.X >= av2.AFCenter.X Then
                    If av1.AFSize.Width >= av2.AFSize.Width Then
                        If av1.AFSize.Height >= av2.AFSize.Height Then
                            If av1.Active Then
                                If Not av2.Active Then Return True
                            End If
                        End If
                    End If
                End If
            End If
            Return False
        End Operator
        ''' <summary>
        ''' Read-only access to the _Type backing field, which the equality operators do not
        ''' compare.
        ''' </summary>
        Public ReadOnly Property [Type]() As DrawType
            Get
                Return _Type
            End Get
        End Property
    End Structure
End Class
End Namespace
