' Exposes the metadata side of a TIFF image: the XMP packet, resolution, orientation and the
' presence or removal of the Exif, ICC, IPTC, GPS and maker-note tags, all read from and written
' to the main IFD held in mv_IFD. Most members first check mv_Init and report Nothing or False
' until the image has been initialised. Flip and Rotate transform at most the first two pages
' through Page(n) and then move the point stored in the Exif tag 37396 with FlipPoint or
' GetRotatedPoint, so that the point keeps matching the picture. Private interface members only
' forward to the public ones, so MetaPicture and UNI_Tiff callers get the same answers as direct
' callers.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports RenraRia.Types

Namespace RenraRia.Picture
    <System.Diagnostics.DebuggerDisplay("Tiff({mv_IDName}): ID={mv_IDNumber}, ByteOrder={mv_ByteOrder}, Pages={Pages}")> _
    Partial Public Class Tiff
        Inherits TiffContainer
        Implements MetaPicture, UNI_Tiff

        ''' <summary>
        ''' The getter wraps the raw bytes of tag 700 in a UTF-8 Binary. It returns Nothing when the
        ''' image is not initialised or the tag is absent, so callers cannot tell those two cases
        ''' apart.
        ''' </summary>
        Public Property XMPData() As Binary
            Get
                If mv_Init Then
                    With mv_IFD
                        If .TagExists(700) Then
                            Return New Binary(mv_IFD.Tag(700).Value, Nothing, qi.gdo("[ŏɑ"), BinaryCharSet.UTF8, -1)
                        Else
                            Return Nothing
                        End If
                    End With
                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal value As Binary)
                ' Assigning Nothing removes tag 700 without checking mv_Init. A non-null value is
                ' written only when the image is initialised, either into the existing tag or into
                ' a newly added tag of type BYTE.
                If value Is Nothing Then
                    mv_IFD.TagDelete(700)
                Else
                    If mv_Init Then
                        If mv_IFD.TagExists(700) Then
                            mv_IFD.Tag(700).Value = value.getByteArray(-1, -1)
                        Else
                            mv_IFD.TagAdd(700, Nothing, TIFF_IFDType.BYTE).Value = value.getByteArray(-1, -1)
                        End If
                    End If
                End If
            End Set
        End Property
        Public Property IDName() As String
            Get
                Return mv_IDName
            End Get
            Set(ByVal value As String)
                mv_IDName = value
            End Set
        End Property
        Public Property IDNumber() As UShort
            Get
                Return mv_IDNumber
            End Get
            Set(ByVal value As UShort)
                mv_IDNumber = value
            End Set
        End Property
        ''' <summary>
        ''' Offsets below 8 are raised to 8 so that the first IFD never overlaps the 8-byte TIFF
        ''' header. For example, setting 4 stores 8.
        ''' </summary>
        Public Property IFDStart() As UInteger
            Get
                Return mv_TiffStart
            End Get
            Set(ByVal value As UInteger)
                If value < 8 Then
                    value = 8
                End If
                mv_TiffStart = value
            End Set
        End Property

        ''' <summary>
        ''' Returns Nothing only when neither resolution tag exists. When only one axis is present,
        ''' its value is cloned to the other, so the result always has both axes set.
        ''' </summary>
        Public Property DPI() As DPI Implements MetaPicture.DPI
            Get
                With mv_IFD
                    Dim dpiRet As New DPI
                    Dim objTag As IFDTag
                    'Get XResolution
                    objTag = .Tag(ExifTag.XResolution)
                    If objTag IsNot Nothing Then
                        Select Case objTag.ValueType
                            Case TIFF_IFDType.SRATIONAL, TIFF_IFDType.RATIONAL
                                dpiRet.XResolution = CType(objTag.Value, Bruch).Clone
                            Case TIFF_IFDType.SHORT, TIFF_IFDType.SSHORT
                                ' CUInt fails on a negative SSHORT value, and the Catch then keeps
                                ' its magnitude, so -72 becomes 72.
                                Try
                                    dpiRet.XResolution = New Types.Bruch_UINT(CUInt(objTag.Value))
                                Catch
                                    dpiRet.XResolution = New Types.Bruch_UINT(Math.Abs(CInt(objTag.Value)))
                                End Try
                        End Select
                    End If
                    'Get YResolution
                    objTag = .Tag(ExifTag.YResolution)
                    If objTag IsNot Nothing Then
                        Select Case objTag.ValueType
                            Case TIFF_IFDType.SRATIONAL, TIFF_IFDType.RATIONAL
                                dpiRet.YResolution = CType(objTag.Value, Bruch).Clone
                            Case TIFF_IFDType.SHORT, TIFF_IFDType.SSHORT
                                Try
                                    dpiRet.YResolution = New Types.Bruch_UINT(CUInt(objTag.Value))
                                Catch
                                    dpiRet.YResolution = New Types.Bruch_UINT(Math.Abs(CInt(objTag.Value)))
                                End Try
                        End Select
                        ' Only YResolution was found, so X takes a copy of Y.
                        If dpiRet.XResolution Is Nothing Then
                            dpiRet.XResolution = dpiRet.YResolution.Clone
                        End If
                    Else
                        ' Without XResolution or YResolution there is no resolution to report at
                        ' all.
                        If dpiRet.XResolution Is Nothing Then Return Nothing
                        dpiRet.YResolution = dpiRet.XResolution.Clone
                    End If
                    'Get Unit
                    objTag = .Tag(ExifTag.ResolutionUnit)
                    Dim sngValue As Integer
                    ' ResolutionUnit follows the TIFF codes: 1 means no absolute unit, 2 means
                    ' inch and 3 means centimetre, and 0 is treated like 1. A rational value is
                    ' converted to a Double and rounded by CInt, so 2/1 maps to DPI. Any other
                    ' value type counts as 1. A missing tag, an unmatched code or a conversion
                    ' error gives Unknown.
                    If objTag IsNot Nothing Then
                        Try
                            Select Case objTag.ValueType
                                Case TIFF_IFDType.SRATIONAL, TIFF_IFDType.RATIONAL
                                    sngValue = CInt(CType(objTag.Value, Bruch).ToDouble)
                                Case TIFF_IFDType.SSHORT, TIFF_IFDType.SLONG, TIFF_IFDType.SHORT, TIFF_IFDType.LONG
                                    sngValue = CType(objTag.Value, Integer)
                                Case Else
                                    sngValue = 1
                            End Select
                            Select Case sngValue
                                Case 0, 1
                                    dpiRet.Unit = DPIUnit.Unit
                                Case 2
                                    dpiRet.Unit = DPIUnit.DPI
                                Case 3
                                    dpiRet.Unit = DPIUnit.DPCM
                                Case Else
                                    dpiRet.Unit = DPIUnit.Unknown
                            End Select
                        Catch
                            dpiRet.Unit = DPIUnit.Unknown
                        End Try
                    Else
                        dpiRet.Unit = DPIUnit.Unknown
                    End If

                    Return dpiRet
                End With
            End Get
            Set(ByVal value As DPI)
                ' Nothing is written unless both axes are present. The resolutions are always
                ' stored as RATIONAL clones, so later changes to the caller's DPI object do not
                ' reach the tags.
                If value Is Nothing Then Exit Property

                If value.XResolution Is Nothing Then Exit Property
                If value.YResolution Is Nothing Then Exit Property

                With mv_IFD
                    .TagAdd(ExifTag.XResolution, value.XResolution.Clone, TIFF_IFDType.RATIONAL)
                    .TagAdd(ExifTag.YResolution, value.YResolution.Clone, TIFF_IFDType.RATIONAL)
                    Select Case value.Unit
                        Case DPIUnit.DPI
                            ' The stored type for ResolutionUnit comes from IFDTag.TiffValueType
                            ' rather than being fixed here.
                            .TagAdd(ExifTag.ResolutionUnit, 2, IFDTag.TiffValueType(ExifTag.ResolutionUnit))
                        Case DPIUnit.DPCM
                            .TagAdd(ExifTag.ResolutionUnit, 3, IFDTag.TiffValueType(ExifTag.ResolutionUnit))
                        Case DPIUnit.Unit
                            .TagAdd(ExifTag.ResolutionUnit, 1, IFDTag.TiffValueType(ExifTag.ResolutionUnit))
                        ' Every other unit, including Unknown, is written as 2
                        ' (inch). A read followed by a write can therefore change the stored unit.
                        Case Else
                            .TagAdd(ExifTag.ResolutionUnit, 2, IFDTag.TiffValueType(ExifTag.ResolutionUnit))
                    End Select
                End With
            End Set
        End Property

#Region "Tagcheck/Delete"
        ''' <summary>
        ''' Tag 34665 is the pointer to the Exif sub-IFD, and only the main IFD is checked for it.
        ''' </summary>
        Public Overridable Function ExifExists() As Boolean
            Return mv_Init AndAlso mv_IFD.TagExists(34665)
        End Function

        Private Function MetaPicture_HasExif() As Boolean Implements MetaPicture.HasExif
            Return ExifExists()
        End Function

        Private Function UNI_Tiff_ExifExists() As Boolean Implements UNI_Tiff.ExifExists
            Return ExifExists()
        End Function

        Public Overrides Function ICCExists() As Boolean
            Return mv_Init AndAlso mv_IFD.TagExists(34675)
        End Function
        'In case of a Tiff that is more than one page the page number to check for must be specified here
        Public Overloads Function ICCExists(ByVal intPage As UInteger) As Boolean
            ' Any exception raised while fetching the page or its tag is swallowed and reported as
            ' False.
            If Not mv_Init Then Return False
            Try
                Return Page(intPage).TagExists(34675)
            Catch
            End Try
            Return False
        End Function
        Public Function IPTCExists() As Boolean
            Return mv_Init AndAlso mv_IFD.TagExists(33723)
        End Function

        Private Function MetaPicture_HasIPTC() As Boolean Implements MetaPicture.HasIPTC
            Return IPTCExists()
        End Function

        Private Function UNI_Tiff_IPTCExists() As Boolean Implements UNI_Tiff.IPTCExists
            Return IPTCExists()
        End Function

        Public Function GPSExists() As Boolean Implements UNI_Tiff.GPSExists
            Return mv_Init AndAlso mv_IFD.TagExists(34853)
        End Function

        Public Function XMPExists() As Boolean
            Return mv_Init AndAlso mv_IFD.TagExists(700)
        End Function

        Private Function MetaPicture_HasXMP() As Boolean Implements MetaPicture.HasXMP
            Return XMPExists()
        End Function

        Private Function UNI_Tiff_XMPExists() As Boolean Implements UNI_Tiff.XMPExists
            Return XMPExists()
        End Function

        ''' <summary>
        ''' Returns False when the image is not initialised or has no IPTC tag. Otherwise it returns
        ''' whatever TagDelete reports.
        ''' </summary>
        Public Function IPTCDelete() As Boolean
            If mv_Init AndAlso mv_IFD.TagExists(33723) Then
                Return mv_IFD.TagDelete(33723)
            End If
            Return False
        End Function

        ''' <summary>
        ''' Removing tag 34665 drops the link to the whole Exif sub-IFD, so ExifExists returns False
        ''' afterwards.
        ''' </summary>
        Public Function ExifDelete() As Boolean
            If mv_Init AndAlso mv_IFD.TagExists(34665) Then
                Return mv_IFD.TagDelete(34665)
            End If
            Return False
        End Function

        ''' <summary>
        ''' Exif presence is checked on mv_Init, but the Exif IFD is read from Page(0). The tags are
        ''' removed only when tag 37500 exists. Tag 59933 is deleted first, its result is ignored,
        ''' and the return value reflects only the deletion of 37500.
        ''' </summary>
        Public Function MakerNotesDelete() As Boolean
            If mv_Init AndAlso mv_IFD.TagExists(34665) Then
                Dim objExifIFD As IFD = CType(Page(0).Tag(34665).Value, IFD)
                If objExifIFD.TagExists(37500) Then
                    objExifIFD.TagDelete(59933)
                    Return objExifIFD.TagDelete(37500)
                End If
            End If
            Return False
        End Function
#End Region

#Region "Rotation"
        ''' <summary>
        ''' Only orientation values 1, 6 and 8 are handled. A value of 1 needs no work and returns
        ''' True. For 6 and 8 the pixels are rotated by 90 or 270 degrees, then the tag is reset to
        ''' 1 and Dirty is set. Any other value, a missing tag or a failed rotation returns False
        ''' and changes nothing here.
        ''' </summary>
        Public Function ExifRotate() As Boolean
            Dim tgOrientation As IFDTag = mv_IFD.Tag(ExifTag.Orientation), bdRet As Boolean
            ' The TypeOf test is False for Nothing, so a missing Orientation tag falls through to
            ' False.
            If TypeOf tgOrientation Is IFDTag Then
                Select Case CInt(tgOrientation.Value)
                    Case 1
                        Return True
                    Case 6
                        bdRet = Rotate(JPEG.RotateDegrees.Rotate_90)
                        If bdRet Then tgOrientation.Value = 1 : Dirty = True : Return True
                    Case 8
                        bdRet = Rotate(JPEG.RotateDegrees.Rotate_270)
                        If bdRet Then tgOrientation.Value = 1 : Dirty = True : Return True
                End Select
            End If
            Return False
        End Function
        Public Property Orientation As TiffOrientation Implements UNI_Tiff.Orientation
            Get
                ' Without an IFD or an Orientation tag, Normal is reported.
                If mv_IFD IsNot Nothing Then
                    Dim tgOrientation As IFDTag = mv_IFD.Tag(ExifTag.Orientation)
                    If tgOrientation IsNot Nothing Then Return CType(tgOrientation.Value, UShort)
                End If
                Return TiffOrientation.Normal
            End Get
            Set(ByVal value As TiffOrientation)
                ' Writing the orientation only records the tag and marks the image dirty. The
                ' pixels are not rotated.
                mv_IFD.TagAdd(ExifTag.Orientation, value, 0)
                Dirty = True
            End Set
        End Property
        ''' <summary>
        ''' Flip.None returns False and changes nothing. Otherwise at most the first two pages are
        ''' flipped. The method stops at the first page that fails and returns False, without
        ''' touching the Exif point or Dirty.
        ''' </summary>
        Public Function Flip(ByVal f As Flip) As Boolean
            Select Case f
                Case RenraRia.Picture.Flip.None
                    Return False
                Case Else
                    Dim Pages As Integer = Me.Pages, bdRet As Boolean = True
                    ' Any page beyond the second is left unflipped.
                    If Pages > 2 Then Pages = 2
                    For n As Integer = 0 To Pages - 1
                        bdRet = bdRet And Me.Page(n).Flip(f)
                        If Not bdRet Then Return bdRet
                    Next
                    ' The first two entries of tag 37396 are mirrored across the image size. For
                    ' example, with a width of 100, a horizontal flip moves x=30 to x=70. Arrays
                    ' shorter than two entries are left as they are.
                    If ExifExists() Then
                        Dim tgImageData As IFDTag = CType(Me.GetIFDByDef(IFDPos.ExifIFD).Tag(37396), IFDTag)
                        If tgImageData IsNot Nothing Then
                            Dim ExifData() As UShort = TryCast(tgImageData.Value, UShort()), ptOld As Point
                            If ExifData IsNot Nothing Then
                                If ExifData.Length >= 2 Then
                                    ptOld = New Point(ExifData(0), ExifData(1))
                                    ptOld = Me.FlipPoint(New Size(Width, Height), f, ptOld)
                                    ExifData(0) = ptOld.X
                                    ExifData(1) = ptOld.Y
                                End If
                            End If
                            tgImageData.Value = ExifData
                        End If
                    End If
                    ' Dirty is set after every successful page flip, even when there is no Exif
                    ' data to update.
                    Dirty = True
                    Return bdRet
            End Select
        End Function
        ''' <summary>
        ''' Follows the same page-limit and early-return rules as Flip. The Exif point is then moved
        ''' by the same angle as the pixels.
        ''' </summary>
        Public Function Rotate(ByVal r As JPEG.RotateDegrees) As Boolean
            Select Case r
                Case JPEG.RotateDegrees.None
                    Return False
                Case Else
                    Dim Pages As Integer = Me.Pages, ExifData() As UShort, bdRet As Boolean = True
                    If Pages > 2 Then Pages = 2
                    For n As Integer = 0 To Pages - 1
                        bdRet = bdRet And Me.Page(n).Rotate(r)
                        If Not bdRet Then Return bdRet
                    Next
                    If ExifExists() Then
                        Dim tgImageData As IFDTag = CType(Me.GetIFDByDef(IFDPos.ExifIFD).Tag(37396), IFDTag), ptOld As Point
                        If tgImageData IsNot Nothing Then
                            ExifData = TryCast(tgImageData.Value, UShort())
                            If ExifData IsNot Nothing Then
                                If ExifData.Length >= 2 Then
                                    ptOld = New Point(ExifData(0), ExifData(1))
                                    Select Case r
                                        Case JPEG.RotateDegrees.Rotate_90, JPEG.RotateDegrees.Rotate_270
                                            ' The enum's numeric value is passed as the angle, and
                                            ' GetRotatedPoint matches it against 90 and 270.
                                            ptOld = Me.GetRotatedPoint(New Size(Width, Height), CInt(r), ptOld)
                                            ' With four entries, the third and fourth are extents.
                                            ' A quarter turn exchanges width and height, so they
                                            ' are swapped, while a half turn keeps them.
                                            If ExifData.Length = 4 Then
                                                Dim uTemp As UShort = ExifData(2)
                                                ExifData(2) = ExifData(3)
                                                ExifData(3) = uTemp
                                            End If
                                        Case JPEG.RotateDegrees.Rotate_180
                                            ptOld = Me.GetRotatedPoint(New Size(Width, Height), 180, ptOld)
                                    End Select
                                    ExifData(0) = ptOld.X
                                    ExifData(1) = ptOld.Y
                                End If
                            End If
                            tgImageData.Value = ExifData
                        End If
                    End If
                    Dirty = True
                    Return bdRet
            End Select
        End Function

        ''' <summary>
        ''' Maps a point by the given angle within szSize. For a 100x50 size and point (10,20), 90
        ''' gives (80,10), 180 gives (90,30) and 270 gives (20,40). Any other angle returns the
        ''' default Point (0,0).
        ''' </summary>
        Protected Function GetRotatedPoint(ByVal szSize As Size, ByVal Angle As Integer, ByVal ptIn As Point) As Point
            Dim ptRet As Point
            Select Case Angle
                Case 270
                    ptRet = New Point(ptIn.Y, szSize.Height - ptIn.X)
                Case 180
                    ptRet = New Point(szSize.Width - ptIn.X, szSize.Height - ptIn.Y)
                Case 90
                    ptRet = New Point(szSize.Width - ptIn.Y, ptIn.X)
            End Select

            Return ptRet
        End Function

        ''' <summary>
        ''' A horizontal flip mirrors X against the width and a vertical flip mirrors Y against the
        ''' height. Any other value reaches the end without a Return and so yields the default Point
        ''' (0,0).
        ''' </summary>
        Protected Function FlipPoint(ByVal szSize As Size, ByVal flipType As Flip, ByVal ptIn As Point) As Point
            Select Case flipType
                Case RenraRia.Picture.Flip.Horizontal
                    Return New Point(szSize.Width - ptIn.X, ptIn.Y)
                Case RenraRia.Picture.Flip.Vertical
                    Return New Point(ptIn.X, szSize.Height - ptIn.Y)
            End Select
        End Function

#End Region

#Region "Helpers"
        ''' <summary>
        ''' When the tag is absent, the resulting NullReferenceException is reported as Nothing. A
        ''' value that is not an IFD raises an invalid cast, which is not caught.
        ''' </summary>
        Private Function UNI_Tiff_ExifIFD() As UNI_IFD Implements UNI_Tiff.ExifIFD
            Try
                Return CType(mv_IFD.Tag(34665).Value, IFD)
            Catch ex As NullReferenceException
                Return Nothing
            End Try
        End Function

        Private Function UNI_Tiff_GPSIFD() As UNI_IFD Implements UNI_Tiff.GPSIFD
            Try
                Return CType(mv_IFD.Tag(34853).Value, IFD)
            Catch ex As NullReferenceException
                Return Nothing
            End Try
        End Function

        Private Function UNI_Tiff_IPTCObject() As Binary Implements UNI_Tiff.IPTCObject
            Try
                Return CType(mv_IFD.Tag(33723).Value, Binary)
            Catch ex As NullReferenceException
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' The search is 1-based and case-insensitive. The result starts Value.Length+2 characters
        ''' after the opening match, and the closing search begins just after that point. For
        ''' example, with intStart=5, a Value of 4 characters and cutEnd=20, Mid takes 9 characters
        ''' from position 11. Empty inputs or a missing marker give Nothing, and XMP is never
        ''' changed.
        ''' </summary>
        Public Shared Function ReadXMPValue(ByVal Value As String, ByRef XMP As String) As String
            If String.IsNullOrEmpty(Value) Then Return Nothing
            If String.IsNullOrEmpty(XMP) Then Return Nothing
            Dim intStart As Integer = InStr(1, XMP, qi.gdo("=") & Value & qi.gdo("?"), CompareMethod.Text)
            If intStart = 0 Then Return Nothing
            Dim cutEnd As Integer = InStr(intStart + Value.Length + 3, XMP, qi.gdo(">Į") & Value & qi.gdo("?"), CompareMethod.Text)
            If cutEnd = 0 Then Return Nothing
            Dim strRet As String = Mid(XMP, intStart + Value.Length + 2, cutEnd - intStart - Value.Length - 2)
            Return strRet
        End Function

        ''' <summary>
        ''' Builds a new 24bpp RGB bitmap, so any alpha is dropped and the caller owns the result.
        ''' The source image is only drawn, never changed.
        ''' </summary>
        Private Function AdjustPhotoGamma(ByVal image As Bitmap, ByVal brightness As Single, ByVal contrast As Single, ByVal gamma As Single) As Bitmap
            If brightness > 1 Then brightness = 1
            If brightness < -1 Then brightness = -1
            If contrast > 1 Then contrast = 1
            If contrast < -1 Then contrast = -1
            ' A zero gamma is replaced by the smallest positive Single, so SetGamma never receives
            ' zero.
            If gamma = 0 Then gamma += Single.Epsilon

            ' The matrix scales each colour channel by 1+contrast and adds an offset of
            ' 1.5*brightness - 0.5*contrast. For brightness 0.2 and contrast 0.4, the scale is 1.4
            ' and the offset is 0.1.
            Dim adjustedBrightness As Single = brightness / 2 - contrast / 2
            Dim imageAttributes As ImageAttributes, adjustedImage As Bitmap
            Dim G As Graphics

            Dim colorMatrix As ColorMatrix = New ColorMatrix(New Single()() _
            {
                New Single() {1 + contrast, 0, 0, 0, 0},
                New Single() {0, 1 + contrast, 0, 0, 0},
                New Single() {0, 0, 1 + contrast, 0, 0},
                New Single() {0, 0, 0, 1, 0},
                New Single() {brightness + adjustedBrightness, brightness + adjustedBrightness, brightness + adjustedBrightness, 0, 1}
            })

            adjustedImage = New Bitmap(image.Width, image.Height, PixelFormat.Format24bppRgb)

            imageAttributes = New ImageAttributes()
            Try
                imageAttributes.SetColorMatrix(colorMatrix)

                imageAttributes.SetGamma(gamma)
                G = Graphics.FromImage(adjustedImage)
                Try
                    G.DrawImage(image, New Rectangle(0, 0, image.Width, image.Height), 0, 0, image.Width, image.Height, GraphicsUnit.Pixel, imageAttributes)
                Finally
                    ' The Graphics object is disposed even if DrawImage throws, and the outer
                    ' Finally does the same for ImageAttributes.
                    If G IsNot Nothing Then DirectCast(G, IDisposable).Dispose()
                End Try
            Finally
                If imageAttributes IsNot Nothing Then DirectCast(imageAttributes, IDisposable).Dispose()
            End Try

            Return adjustedImage
        End Function
#End Region

    End Class
End Namespace
