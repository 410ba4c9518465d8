Option Explicit On
Option Strict On
Option Infer Off

Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Xml

Namespace RenraRia.Picture
Partial Public Class JPEG
    Implements MetaPicture
    Implements Localization.ILocalizationResource

#Region "Variables"

#End Region

#Region "Commands"

    ''' <summary>
    ''' Flips the picture losslessly, then brings the thumbnail, the image markers, the XMP
    ''' orientation data and the EXIF subject area in line with it. A Flip value of 0 changes
    ''' nothing and returns True. Values other than Horizontal and Vertical return False before
    ''' anything is modified.
    ''' </summary>
    Public Function Flip(flipType As RenraRia.Picture.Flip) As Boolean
        Dim rtn As Boolean, oFlip As System.Drawing.RotateFlipType, ms As IO.MemoryStream
        Dim orig As IO.MemoryStream, bm As System.Drawing.Bitmap
        Dim codecInfo As System.Drawing.Imaging.ImageCodecInfo, newJpeg As JPEG
        Dim myEncoder As System.Drawing.Imaging.Encoder
        Dim myEncoderParameters As System.Drawing.Imaging.EncoderParameters
        Dim myEncoderParameter As System.Drawing.Imaging.EncoderParameter
        Dim newThumb As System.Drawing.Image
        Dim iIndex As Integer
        Dim thumbratio As Double
        Dim oMarker As JPEGMarker, aMarkers() As JPEGMarker
        Dim info As System.Xml.XmlDocument, xmpDoc As XMP.Document
        Dim oTag As UNI_Tag, anInfo As UInt16(), pt As Point

        If CInt(flipType) = 0 Then Return True

        'Get the current picture
        orig = DataMemoryStream(True)
        ' The Bitmap reads from orig for as long as it exists, so orig is closed only after bm has
        ' been saved and disposed.
        bm = New System.Drawing.Bitmap(orig)

        'Create an Encoder object based on the GUID for the Transformation parameter category.
        codecInfo = GetEncoderInfo()
        myEncoder = System.Drawing.Imaging.Encoder.Transformation
        myEncoderParameters = New System.Drawing.Imaging.EncoderParameters(1)
        'Save the bitmap as a JPG file with lossless rotation.
        Select Case flipType
            Case RenraRia.Picture.Flip.Horizontal
                myEncoderParameter = New System.Drawing.Imaging.EncoderParameter(myEncoder, System.Drawing.Imaging.EncoderValue.TransformFlipHorizontal)
                oFlip = System.Drawing.RotateFlipType.RotateNoneFlipX
            Case RenraRia.Picture.Flip.Vertical
                myEncoderParameter = New System.Drawing.Imaging.EncoderParameter(myEncoder, System.Drawing.Imaging.EncoderValue.TransformFlipVertical)
                oFlip = System.Drawing.RotateFlipType.RotateNoneFlipY
            ' Nothing in the file has changed yet, so releasing the local objects is enough before
            ' returning False.
            Case Else
                orig.Close()
                orig.Dispose()
                orig = Nothing
                bm.Dispose() : bm = Nothing
                myEncoder = Nothing : codecInfo = Nothing
                myEncoderParameters.Dispose() : myEncoderParameters = Nothing
                Return False
        End Select
        newThumb = Nothing
        'Generate the correctly flipped thumbnail if it exists.
        If CInt(ThumbnailExists()) > 0 Then
            'Resize the thumbnail so it is complaint with the maximum thumbnail size in the standard (160x160 pixels).
            If bm.Width > bm.Height Then
                ' The longer side becomes 160 and the other keeps the aspect ratio, e.g. 4000x3000
                ' gives a ratio of 1.333 and a 160x120 thumbnail. A square picture takes the Else
                ' branch and gives 160x160.
                thumbratio = CDbl(bm.Width / bm.Height)
                newThumb = bm.GetThumbnailImage(160, CInt(160 / thumbratio), AddressOf ThumbnailCallback, Nothing)
            Else
                thumbratio = CDbl(bm.Height / bm.Width)
                newThumb = bm.GetThumbnailImage(CInt(160 / thumbratio), 160, AddressOf ThumbnailCallback, Nothing)
            End If
            'Flip the thumbnail
            newThumb.RotateFlip(oFlip)
        End If
        'Also flip the main picture
        myEncoderParameters.Param(0) = myEncoderParameter
        ms = New System.IO.MemoryStream
        ' Saving with the Transformation parameter lets the JPEG encoder rearrange the existing
        ' coded blocks instead of decoding and re-encoding the pixels.
        bm.Save(ms, codecInfo, myEncoderParameters)
        ' The thumbnail from GetThumbnailImage is a separate image, so it stays usable after bm is
        ' disposed.
        bm.Dispose() : myEncoderParameters.Dispose() : myEncoderParameter.Dispose()
        'Add the thumbnail to the main picture. The best thumbnail size will be automatically selected.
        If Not newThumb Is Nothing Then MakeThumb(newThumb, ThumbnailExists())

        'The new flipped JPEG
        newJpeg = New JPEG(New Binary(ms.ToArray, "OŌ", "Nœɇ͆", BinaryCharSet.Default, -1))
        orig.Close() : orig.Dispose()
        ms.Close() : ms.Dispose()

        'Force the DHT and DQT markers to be in a single marker each
        newJpeg.MergeDHTDQT()

        'Copy the image markers of the new JPEG into the current one
        aMarkers = newJpeg.Markers(JPEG_Marker.DATA)
        ' The loop below only adds DRI markers and never deletes them, so existing ones are
        ' removed first. Without this, an old restart interval would stay when the re-encoded
        ' image has none.
        MarkerDelete(JPEG_Marker.DRI, JPEG_Marker.DATA, -1)
        For iIndex = 0 To UBound(aMarkers)
            Select Case aMarkers(iIndex).Marker
                Case JPEG_Marker.DATA
                    ' Only the coded image data is swapped into the existing DATA marker, so the
                    ' metadata markers of the current file stay where they are.
                    oMarker = Me(JPEG_Marker.DATA, 0)
                    oMarker.Data = aMarkers(iIndex).Data
                Case JPEG_Marker.DQT
                    ' Each DQT or DHT from the new JPEG deletes all existing ones before it is
                    ' added. This works only because MergeDHTDQT has left at most one of each; a
                    ' second one would delete the first.
                    MarkerDelete(JPEG_Marker.DQT, JPEG_Marker.DATA, -1)
                    MarkerAdd(aMarkers(iIndex))
                Case JPEG_Marker.DHT
                    MarkerDelete(JPEG_Marker.DHT, JPEG_Marker.DATA, -1)
                    MarkerAdd(aMarkers(iIndex))
                Case JPEG_Marker.DRI
                    MarkerAdd(aMarkers(iIndex))
                ' The ranges skip SOF4 and SOF12, whose code positions in the JPEG standard belong
                ' to DHT and DAC rather than to frame headers.
                Case JPEG_Marker.SOF0 To JPEG_Marker.SOF3, JPEG_Marker.SOF5 To JPEG_Marker.SOF11, JPEG_Marker.SOF13 To JPEG_Marker.SOF15
                    'Delete all other SOFx markers from the current JPEG
                    MarkerDelete(JPEG_Marker.SOF0, JPEG_Marker.SOF3, 0)
                    MarkerDelete(JPEG_Marker.SOF5, JPEG_Marker.SOF11, 0)
                    MarkerDelete(JPEG_Marker.SOF13, JPEG_Marker.SOF15, 0) : MarkerAdd(aMarkers(iIndex))
                    ' The cached frame header is rebuilt from the new marker. The subject area is
                    ' updated further down, after this replacement.
                    mv_oSOF = New SOFx(aMarkers(iIndex).Marker, aMarkers(iIndex).Data)
                Case JPEG_Marker.SOS
                    'Only one SOS allowed so remove all existing SOS markers
                    MarkerDelete(JPEG_Marker.SOS, JPEG_Marker.DATA, -1) : MarkerAdd(aMarkers(iIndex))
            End Select
        Next
        ' Marks the in-memory file as changed, independent of whether XMP or EXIF are updated
        ' below.
        mv_bDirty = True
        newJpeg = Nothing : oMarker = Nothing
        orig = Nothing : ms = Nothing
        myEncoder = Nothing : codecInfo = Nothing
        myEncoderParameter = Nothing : myEncoderParameters = Nothing
        xmpDoc = Nothing : info = Nothing

        'Update XMP, Flip the xmp data
        rtn = False
        ' Without XMP, info stays Nothing. The XMP block is rebuilt only when the flip routine
        ' reports that it changed an element.
        If HasXMP() Then
            xmpDoc = New XMP.Document(XMPData)
            info = xmpDoc.DataBase()
        End If
        Select Case flipType
            Case RenraRia.Picture.Flip.Horizontal
                rtn = RenraRia.Picture.Picture.FlipXMPInfo(info, RenraRia.Picture.Flip.Horizontal)
            Case RenraRia.Picture.Flip.Vertical
                rtn = RenraRia.Picture.Picture.FlipXMPInfo(info, RenraRia.Picture.Flip.Vertical)
        End Select
        'If an element was found and changed then update the XMP metadata
        If rtn Then XMPData = New Binary(xmpDoc.BuildXMP(XMP.Optimize.No, vbTab), Nothing, "", BinaryCharSet.Default, -1)
        info = Nothing : xmpDoc = Nothing

        'Update the EXIF subject area
        If HasExif() Then
            If _Tiff.ExifExists() Then
                ' In the EXIF standard, SubjectArea holds 2 values (a point), 3 (a circle with
                ' centre and diameter) or 4 (a rectangle with centre, width and height). Only the
                ' centre in the first two values is moved.
                oTag = _Tiff.GetIFDByDef(IFDPos.ExifIFD).Tag(ExifTag.SubjectArea)
                If Not oTag Is Nothing Then
                    anInfo = TryCast(oTag.Value, UInt16())
                    If Not anInfo Is Nothing AndAlso anInfo.Length >= 2 Then
                        'Calculate the new position of the subject.
                        pt = New Point(CInt(anInfo(0)), CInt(anInfo(1)))
                        ' Example: width 4000 and a subject at (1000,500) flipped horizontally
                        ' gives (3000,500).
                        pt = FlipPoint(New Size(Width(), Height()), flipType, pt)
                        ' CUShort raises an OverflowException for a result outside 0..65535.
                        anInfo(0) = CUShort(pt.X) : anInfo(1) = CUShort(pt.Y)
                        'Change the subject area tag values
                        If TypeOf _Tiff Is Tiff Then
                            DirectCast(_Tiff, Tiff).GetIFDByDef(IFDPos.ExifIFD).Tag(ExifTag.SubjectArea).Value = anInfo
                        ElseIf TypeOf _Tiff Is SmartTIFF Then
                            DirectCast(_Tiff, SmartTIFF).GetIFDByDef(IFDPos.ExifIFD)(CInt(ExifTag.SubjectArea), 0) = anInfo
                        End If
                    End If
                End If
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' For a mode other than Horizontal or Vertical the function ends without a Return, so it
    ''' yields Point.Empty (0,0).
    ''' </summary>
    Protected Function FlipPoint(ByVal szSize As Size, ByVal flipType As RenraRia.Picture.Flip, ByVal ptIn As Point) As Point
        'Used to calculate a location in the flipped picture
        Select Case flipType
            Case RenraRia.Picture.Flip.Horizontal
                Return New Point(szSize.Width - ptIn.X, ptIn.Y)
            Case RenraRia.Picture.Flip.Vertical
                Return New Point(ptIn.X, szSize.Height - ptIn.Y)
        End Select

    End Function

    ''' <summary>
    ''' Rotates one page of the file. Returns False when that page cannot be obtained.
    ''' </summary>
    Public Function Rotate(ByVal Page As Integer, ByVal Degrees As JPEG.RotateDegrees) As Boolean
        Dim oPage As JPEG
        oPage = Me.Page(Page)
        'If NOTHING then something is wrong and panic!!!
        If Not oPage Is Nothing Then
            Return oPage.Rotate(Degrees)
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Rotates the picture losslessly in the same steps as Flip. The Select further down compares
    ''' CInt(Degrees) with 90, 180 and 270, so the RotateDegrees values are expected to equal the angle. A
    ''' value of 0 is a no-op that returns True.
    ''' </summary>
    Public Function Rotate(ByVal Degrees As JPEG.RotateDegrees) As Boolean
        Dim rtn As Boolean, oRot As System.Drawing.RotateFlipType, ms As IO.MemoryStream
        Dim orig As IO.MemoryStream, bm As System.Drawing.Bitmap
        Dim codecInfo As System.Drawing.Imaging.ImageCodecInfo, newJpeg As JPEG
        Dim myEncoder As System.Drawing.Imaging.Encoder
        Dim myEncoderParameters As System.Drawing.Imaging.EncoderParameters
        Dim myEncoderParameter As System.Drawing.Imaging.EncoderParameter
        Dim newThumb As System.Drawing.Image
        Dim iIndex As Integer
        Dim thumbratio As Double
        Dim oMarker As JPEGMarker, aMarkers() As JPEGMarker
        Dim info As System.Xml.XmlDocument, xmpDoc As XMP.Document
        Dim oTag As UNI_Tag, anInfo As UInt16(), pt As Point, swap As UInt16

        If CInt(Degrees) = 0 Then Return True

        'Get the current picture
        orig = DataMemoryStream(True)
        bm = New System.Drawing.Bitmap(orig)

        'Create an Encoder object based on the GUID for the Transformation parameter category.
        codecInfo = GetEncoderInfo()
        myEncoder = System.Drawing.Imaging.Encoder.Transformation
        myEncoderParameters = New System.Drawing.Imaging.EncoderParameters(1)
        'Save the bitmap as a JPG file with lossless rotation.
        Select Case Degrees
            Case JPEG.RotateDegrees.Degrees90
                myEncoderParameter = New System.Drawing.Imaging.EncoderParameter(myEncoder, System.Drawing.Imaging.EncoderValue.TransformRotate90)
                oRot = System.Drawing.RotateFlipType.Rotate90FlipNone
            Case JPEG.RotateDegrees.Degrees270
                myEncoderParameter = New System.Drawing.Imaging.EncoderParameter(myEncoder, System.Drawing.Imaging.EncoderValue.TransformRotate270)
                oRot = System.Drawing.RotateFlipType.Rotate270FlipNone
            Case JPEG.RotateDegrees.Degrees180
                myEncoderParameter = New System.Drawing.Imaging.EncoderParameter(myEncoder, System.Drawing.Imaging.EncoderValue.TransformRotate180)
                oRot = System.Drawing.RotateFlipType.Rotate180FlipNone
            Case Else
                orig.Close()
                orig.Dispose()
                orig = Nothing
                bm.Dispose() : bm = Nothing
                myEncoder = Nothing : codecInfo = Nothing
                myEncoderParameters.Dispose() : myEncoderParameters = Nothing
                Return False
        End Select
        newThumb = Nothing
        'Generate the correctly rotated thumbnail if it exists.
        If CInt(ThumbnailExists()) > 0 Then
            'Resize the thumbnail so it is complaint with the maximum thumbnail size in the standard (160x160 pixels).
            If bm.Width > bm.Height Then
                thumbratio = CDbl(bm.Width / bm.Height)
                newThumb = bm.GetThumbnailImage(160, CInt(160 / thumbratio), AddressOf ThumbnailCallback, Nothing)
            Else
                thumbratio = CDbl(bm.Height / bm.Width)
                newThumb = bm.GetThumbnailImage(CInt(160 / thumbratio), 160, AddressOf ThumbnailCallback, Nothing)
            End If
            'Rotate the thumbnail
            newThumb.RotateFlip(oRot)
        End If
        'Also rotate the main picture
        myEncoderParameters.Param(0) = myEncoderParameter
        ms = New System.IO.MemoryStream
        bm.Save(ms, codecInfo, myEncoderParameters)
        bm.Dispose() : myEncoderParameters.Dispose() : myEncoderParameter.Dispose()
        'Add the thumbnail to the main picture. The best thumbnail size will be automatically selected.
        If Not newThumb Is Nothing Then MakeThumb(newThumb, ThumbnailExists())

        'The new rotated JPEG
        newJpeg = New JPEG(New Binary(ms.ToArray, "OŌ", "Nœɇ͆", BinaryCharSet.Default, -1))
        orig.Close() : orig.Dispose()
        ms.Close() : ms.Dispose()

        'Force the DHT and DQT markers to be in a single marker each
        newJpeg.MergeDHTDQT()

        'Copy the image markers of the new JPEG into the current one
        aMarkers = newJpeg.Markers(JPEG_Marker.DATA)
        ' Cleared before the loop for the same reason as in Flip: DRI markers are only ever added
        ' inside it.
        MarkerDelete(JPEG_Marker.DRI, JPEG_Marker.DATA, -1)
        For iIndex = 0 To UBound(aMarkers)
            Select Case aMarkers(iIndex).Marker
                Case JPEG_Marker.DATA
                    oMarker = Me(JPEG_Marker.DATA, 0)
                    oMarker.Data = aMarkers(iIndex).Data
                Case JPEG_Marker.DQT
                    MarkerDelete(JPEG_Marker.DQT, JPEG_Marker.DATA, -1)
                    MarkerAdd(aMarkers(iIndex))
                Case JPEG_Marker.DHT
                    MarkerDelete(JPEG_Marker.DHT, JPEG_Marker.DATA, -1)
                    MarkerAdd(aMarkers(iIndex))
                Case JPEG_Marker.DRI
                    MarkerAdd(aMarkers(iIndex))
                Case JPEG_Marker.SOF0 To JPEG_Marker.SOF3, JPEG_Marker.SOF5 To JPEG_Marker.SOF11, JPEG_Marker.SOF13 To JPEG_Marker.SOF15
                    'Delete all other SOFx markers from the current JPEG
                    MarkerDelete(JPEG_Marker.SOF0, JPEG_Marker.SOF3, 0)
                    MarkerDelete(JPEG_Marker.SOF5, JPEG_Marker.SOF11, 0)
                    MarkerDelete(JPEG_Marker.SOF13, JPEG_Marker.SOF15, 0) : MarkerAdd(aMarkers(iIndex))
                    mv_oSOF = New SOFx(aMarkers(iIndex).Marker, aMarkers(iIndex).Data)
                Case JPEG_Marker.SOS
                    'Only one SOS allowed so remove all existing SOS markers
                    MarkerDelete(JPEG_Marker.SOS, JPEG_Marker.DATA, -1) : MarkerAdd(aMarkers(iIndex))
            End Select
        Next
        mv_bDirty = True
        newJpeg = Nothing : oMarker = Nothing
        orig = Nothing : ms = Nothing
        myEncoder = Nothing : codecInfo = Nothing
        myEncoderParameter = Nothing : myEncoderParameters = Nothing
        xmpDoc = Nothing : info = Nothing

        'Update XMP
        rtn = False
        If HasXMP() Then
            xmpDoc = New XMP.Document(XMPData)
            ' When there is no XMP, info stays Nothing and XMPData is only rebuilt if the rotate
            ' routine reports a change.
            info = xmpDoc.DataBase()
        End If
        Select Case Degrees
            Case JPEG.RotateDegrees.Degrees90
                rtn = RenraRia.Picture.Picture.RotateXMPInfo(info, TiffOrientation.Rotate90)
            Case JPEG.RotateDegrees.Degrees180
                rtn = RenraRia.Picture.Picture.RotateXMPInfo(info, TiffOrientation.Rotate180)
            Case JPEG.RotateDegrees.Degrees270
                rtn = RenraRia.Picture.Picture.RotateXMPInfo(info, TiffOrientation.Rotate270)
        End Select
        'If an element was found and changed then update the XMP metadata
        If rtn Then XMPData = New Binary(xmpDoc.BuildXMP(XMP.Optimize.No, vbTab), Nothing, "", BinaryCharSet.Default, -1)
        info = Nothing : xmpDoc = Nothing

        'Update the EXIF subject area
        If HasExif() Then
            If _Tiff.ExifExists() Then
                oTag = _Tiff.GetIFDByDef(IFDPos.ExifIFD).Tag(ExifTag.SubjectArea)
                If Not oTag Is Nothing Then
                    anInfo = TryCast(oTag.Value, UInt16())
                    If Not anInfo Is Nothing AndAlso anInfo.Length >= 2 Then
                        'Calculate the new position of the subject.
                        pt = New Point(CInt(anInfo(0)), CInt(anInfo(1)))
                        Select Case CInt(Degrees)
                            Case 90, 270
                                ' A quarter turn exchanges the picture's axes. The centre is
                                ' therefore mapped with RotatePoint, and a rectangle's width and
                                ' height trade places. A circle's diameter needs no change.
                                pt = RotatePoint(New Size(Width(), Height()), CInt(Degrees), pt)
                                'Swap the width and height of a rectangular subject area
                                If anInfo.Length = 4 Then
                                    swap = anInfo(2)
                                    anInfo(2) = anInfo(3)
                                    anInfo(3) = swap
                                End If
                            Case 180
                                ' A half turn keeps the axes, so only the centre moves and the
                                ' extent values stay the same.
                                pt = RotatePoint(New Size(Me.Width(), Height()), 180, pt)
                        End Select
                        ' CUShort raises an OverflowException for a result outside 0..65535.
                        anInfo(0) = CUShort(pt.X) : anInfo(1) = CUShort(pt.Y)
                        'Change the subject area tag values
                        If TypeOf _Tiff Is Tiff Then
                            DirectCast(_Tiff, Tiff).GetIFDByDef(IFDPos.ExifIFD).Tag(ExifTag.SubjectArea).Value = anInfo
                        ElseIf TypeOf _Tiff Is SmartTIFF Then
                            DirectCast(_Tiff, SmartTIFF).GetIFDByDef(IFDPos.ExifIFD)(CInt(ExifTag.SubjectArea), 0) = anInfo
                        End If
                    End If
                End If
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Example: 4000x3000 rotated by 90 gives szSize = 3000x4000, and (1000,500) becomes (3000-500,
    ''' 1000) = (2500,1000). Any angle other than 90, 180 or 270 yields Point.Empty.
    ''' </summary>
    Protected Function RotatePoint(ByVal szSize As Size, ByVal Angle As Integer, ByVal ptIn As Point) As Point
        'Used to calculate a location in the rotated picture; szSize is the size after rotation
        Select Case Angle
            Case 270
                Return New Point(ptIn.Y, szSize.Height - ptIn.X)
            Case 180
                Return New Point(szSize.Width - ptIn.X, szSize.Height - ptIn.Y)
            Case 90
                Return New Point(szSize.Width - ptIn.Y, ptIn.X)
        End Select

    End Function

    ''' <summary>
    ''' Ensures the file has an EXIF APP1 marker and an EXIF IFD, creating whichever is missing.
    ''' Always returns True.
    ''' </summary>
    Public Function ExifCreate() As Boolean
        'If there is no EXIF marker yet then create one
        If Not HasExif() Then
            ' "MM" selects big-endian byte order, and 42 is the TIFF identification number that
            ' follows it.
            Me._Tiff = New Tiff("MM", 42US, "Exif")
            _Tiff.UseEXIF3UTFTagTypes = _UseEXIF3UTFTagTypes
            ' The APP1 payload begins with the EXIF identifier: "Exif" followed by two zero bytes.
            _ExifMarker = New JPEGMarker(JPEG_Marker.APP1, New Binary(String.Concat("Exif", New String(ChrW(0), 2)), _Tiff.ByteOrder, "Exif", BinaryCharSet.Default, -1))
            MarkerAdd(_ExifMarker)
            mv_bDirty = True
        End If
        'Create the EXIF IFD if it does not exist yet
        If Not _Tiff.ExifExists() Then
            If TypeOf _Tiff Is SmartTIFF Then
                ReadExifMarker(_ExifMarker)
            End If
            ' The flag is set again here because _Tiff may have been read from the file rather
            ' than created above.
            Me._Tiff.UseEXIF3UTFTagTypes = _UseEXIF3UTFTagTypes
            DirectCast(_Tiff, Tiff).ExifCreate()
        End If
        Return True
    End Function

#End Region

End Class
End Namespace
