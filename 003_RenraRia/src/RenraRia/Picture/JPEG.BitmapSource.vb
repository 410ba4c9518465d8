Imports System
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Media.Imaging
Imports RenraRia.Picture.ColorProfile
Imports RenraRia.Picture.Encoding
Imports Media = System.Windows.Media

Namespace RenraRia.Picture

   Partial Public Class JPEG
      Implements MetaPicture, RenraRia.Localization.ILocalizationResource

#Region "Variables"

#End Region

#Region "Resources"

#End Region

      ''' <summary>
      ''' The getter decodes the current marker list into a WPF bitmap. The setter re-encodes a
      ''' bitmap into new markers and carries over selected metadata markers from the old list. Both
      ''' sides depend on JPEGCodec: the setter handles DotNet and JPEGTurbo, and when _SOFType is
      ''' 200 or more the getter returns Nothing for DotNet.
      ''' </summary>
      Public Property BitmapSource As Media.Imaging.BitmapSource
         Get
            Dim oResult As Media.Imaging.BitmapSource
            Dim bStreamOpen As Boolean = False
            Dim oStream As MemoryStream = Nothing
            ' Failures inside the inner block are reported through Error.Raise and give a Nothing
            ' result; the outer block only drops the local stream reference.
            Try
               Try
                  ' Files with _SOFType below 200 are decoded by the WPF codecs; other values go
                  ' on to the arithmetic checks and the JPEGDLL path.
                  If _SOFType < 200 Then
                     ' An embedded ICC profile is used only when the caller has also enabled
                     ' _UseICCProfile.
                     Dim bUseICC As Boolean = HasICC() AndAlso _UseICCProfile
                     ' Without a usable profile, an interoperability index with one specific value
                     ' makes the getter attach the built-in Adobe RGB profile as ICCData and
                     ' decode with colour management, so reading this property can change ICCData.
                     If Not bUseICC AndAlso _Tiff IsNot Nothing Then
                        Dim oIFD As UNI_IFD = _Tiff.GetIFDByDef(IFDPos.IOPIFD)
                        If oIFD IsNot Nothing Then
                           Dim oTag As UNI_Tag = oIFD.Tag(ExifTag.InteroperabilityIndex)
                           If oTag IsNot Nothing AndAlso CStr(oTag.Value) = "QĲȲ" Then
                              Dim bDirty As Boolean = mv_bDirty
                              ICCData = New Binary(ICCProfile.AdobeRGB.Clone(), "OŌ", "", BinaryCharSet.Default, -1)
                              mv_bDirty = mv_bDirty
                              bUseICC = True
                           End If
                        End If
                     End If

                     ' BitmapDecoder.Create picks the decoder from the stream contents and keeps
                     ' colour profile handling; PreservePixelFormat keeps the stored pixel format
                     ' instead of converting it.
                     If bUseICC Then
                        ' DataMemoryStream(True) rebuilds a reduced file from the marker list.
                        ' OnLoad caching reads all pixels before returning, so the returned frame
                        ' does not need the stream afterwards.
                        oStream = DataMemoryStream(True)
                        bStreamOpen = True
                        oResult = BitmapDecoder.Create(oStream, BitmapCreateOptions.PreservePixelFormat, BitmapCacheOption.OnLoad).Frames(0)
                     Else
                        oStream = DataMemoryStream(True)
                        bStreamOpen = True
                        ' Without a profile, IgnoreColorProfile makes the JPEG decoder skip any
                        ' embedded profile.
                        oResult = New JpegBitmapDecoder(oStream, BitmapCreateOptions.PreservePixelFormat Or BitmapCreateOptions.IgnoreColorProfile, BitmapCacheOption.OnLoad).Frames(0)
                     End If
                  ElseIf Not CanArithmetic Then
                     ' If arithmetic coding is not available, no bitmap can be produced.
                     oResult = Nothing
                  ElseIf JPEGCodec = eJPEGCodec.DotNet Then
                     ' The DotNet codec setting has no decoder for this case, so the result is
                     ' Nothing.
                     oResult = Nothing
                  Else
                     Dim oDLL As JPEGDLL = Nothing
                     Try
                        ' JPEGDLL decodes the complete Data() bytes; width, height, sampling and
                        ' error text come back ByRef and are not used further here.
                        oDLL = JPEGDLL.CreateInstance()
                        Dim iWidth As Integer = 0
                        Dim iHeight As Integer = 0
                        Dim eSampling As JPEGDLL.TJSamp = JPEGDLL.TJSamp.SubSampling_444
                        Dim sError As String = ""
                        oResult = oDLL.DeCompressBitmapSource(Me.Data().toArray(), iWidth, iHeight, eSampling, sError)
                     Catch ex As Exception
                        ' A failure here gives Nothing without raising an error, unlike failures
                        ' caught by the outer block.
                        oResult = Nothing
                     Finally
                        oDLL = Nothing
                     End Try
                  End If
               Catch ex As Exception
                  ' bStreamOpen is set only after DataMemoryStream returns, so only a stream that
                  ' was actually created is closed.
                  If bStreamOpen AndAlso oStream IsNot Nothing Then
                     oStream.Close()
                     oStream.Dispose()
                  End If
                  ' The error code and the _Resources(15) text go to the shared Error object.
                  [Error].Raise(-2147221495, _Resources(15), "", "")
                  oResult = Nothing
               End Try
            Finally
               ' Only the local reference is dropped; after a successful decode the stream itself
               ' is not closed here.
               oStream = Nothing
            End Try
            Return oResult
         End Get
         Set(value As Media.Imaging.BitmapSource)
            ' If the codec is neither DotNet nor JPEGTurbo, the markers stay unchanged, but the
            ' Exif update below still runs.
            Select Case JPEGCodec
               Case eJPEGCodec.DotNet
                  ' With DotNet, 4:4:4 is encoded straight into this object by
                  ' JPEGEncoder.EncodeImage. The other three listed samplings go through a
                  ' temporary JPEG built with 4:2:0, whichever of them was requested.
                  Select Case _SubSampling
                     Case RenraRia.Picture.SubSampling.Sampling_4_4_4
                        JPEGEncoder.EncodeImage(value, CInt(_Quality), Me, False)
                        mv_bDirty = True
                     Case RenraRia.Picture.SubSampling.Sampling_4_4_0, RenraRia.Picture.SubSampling.Sampling_4_2_2, RenraRia.Picture.SubSampling.Sampling_4_2_0
                        ' The temporary JPEG holds the new compressed image. The markers returned
                        ' by its Markers(JPEG_Marker.DATA) replace the whole list, and selected
                        ' old markers are then put back.
                        Dim oJPEG As New JPEG(value, CInt(_Quality), RenraRia.Picture.SubSampling.Sampling_4_2_0, False)
                        ' The old list is copied first, because Clear empties mv_aMarkers before
                        ' the loop reads it.
                        Dim aMarkers As JPEGMarker() = mv_aMarkers.ToArray()
                        mv_aMarkers.Clear()
                        mv_aMarkers.AddRange(oJPEG.Markers(JPEG_Marker.DATA))
                        For i As Integer = 0 To aMarkers.GetUpperBound(0)
                           Select Case aMarkers(i).Marker
                              Case JPEG_Marker.APP0
                                 ' Only an APP0 whose leading ASCIIZ text matches the fixed
                                 ' identifier is merged. Its resolutions above 1 and its units
                                 ' overwrite those of the APP0 in the new markers. Example: an old
                                 ' X resolution of 300 replaces the new value, while an old value
                                 ' of 1 keeps the new one.
                                 If aMarkers(i).Data.getASCIIZ(0, 0) = "NŅɋ͇" Then
                                    Dim oOldApp0 As App0 = New App0(aMarkers(i).Data)
                                    Dim oNewApp0 As App0 = App0Read()
                                    If oNewApp0 Is Nothing Then
                                       oNewApp0 = New App0(Nothing)
                                    End If
                                    If oOldApp0.XResolution > 1 Then
                                       oNewApp0.XResolution = oOldApp0.XResolution
                                    End If
                                    If oOldApp0.YResolution > 1 Then
                                       oNewApp0.YResolution = oOldApp0.YResolution
                                    End If
                                    oNewApp0.Units = oOldApp0.Units
                                    App0Write(oNewApp0)
                                    oOldApp0 = Nothing
                                    oNewApp0 = Nothing
                                 End If
                              ' APP1 to APP3, APP13 and COM markers are appended again. Every
                              ' other old marker, including old tables and frame headers, is
                              ' dropped.
                              Case JPEG_Marker.APP1, JPEG_Marker.APP2, JPEG_Marker.APP3
                                 MarkerAdd(aMarkers(i))
                              Case JPEG_Marker.APP13
                                 MarkerAdd(aMarkers(i))
                              Case JPEG_Marker.COM
                                 MarkerAdd(aMarkers(i))
                           End Select
                           aMarkers(i) = Nothing
                        Next
                        ' mv_oSOF is rebuilt from the first SOF0 of the new list, so dimensions
                        ' read afterwards come from the new image; the new list is expected to
                        ' contain an SOF0.
                        mv_oSOF = New SOFx(JPEG_Marker.SOF0, Me(JPEG_Marker.SOF0, 0).Data)
                        aMarkers = Nothing
                        mv_bDirty = True
                     Case Else
                        ' The message text is built from the enum name: five characters from index
                        ' 9, with underscores turned into colons. Example: a name such as
                        ' "Sampling_4_1_1" gives "4:1:1".
                        Throw New NotSupportedException(String.Format(_Resources(0), _SubSampling.ToString().Substring(9, 5).Replace("_"c, ":"c)))
                  End Select

               Case eJPEGCodec.JPEGTurbo
                  Select Case _SubSampling
                     ' JPEGTurbo accepts all four listed samplings but, like the DotNet branch,
                     ' encodes them through a temporary JPEG with 4:2:0.
                     Case RenraRia.Picture.SubSampling.Sampling_4_4_4, RenraRia.Picture.SubSampling.Sampling_4_4_0, RenraRia.Picture.SubSampling.Sampling_4_2_2, RenraRia.Picture.SubSampling.Sampling_4_2_0
                        Dim oJPEG As New JPEG(value, CInt(_Quality), RenraRia.Picture.SubSampling.Sampling_4_2_0, False)
                        Dim aMarkers As JPEGMarker() = mv_aMarkers.ToArray()
                        mv_aMarkers.Clear()
                        mv_aMarkers.AddRange(oJPEG.Markers(JPEG_Marker.DATA))
                        For i As Integer = 0 To aMarkers.GetUpperBound(0)
                           Select Case aMarkers(i).Marker
                              Case JPEG_Marker.APP0
                                 If aMarkers(i).Data.getASCIIZ(0, 0) = "NŅɋ͇" Then
                                    Dim oOldApp0 As App0 = New App0(aMarkers(i).Data)
                                    Dim oNewApp0 As App0 = App0Read()
                                    If oNewApp0 Is Nothing Then
                                       oNewApp0 = New App0(Nothing)
                                    End If
                                    If oOldApp0.XResolution > 1 Then
                                       oNewApp0.XResolution = oOldApp0.XResolution
                                    End If
                                    If oOldApp0.YResolution > 1 Then
                                       oNewApp0.YResolution = oOldApp0.YResolution
                                    End If
                                    oNewApp0.Units = oOldApp0.Units
                                    App0Write(oNewApp0)
                                    oOldApp0 = Nothing
                                    oNewApp0 = Nothing
                                 End If
                              Case JPEG_Marker.APP1, JPEG_Marker.APP2, JPEG_Marker.APP3
                                 MarkerAdd(aMarkers(i))
                              Case JPEG_Marker.APP13
                                 MarkerAdd(aMarkers(i))
                              Case JPEG_Marker.COM
                                 MarkerAdd(aMarkers(i))
                           End Select
                           aMarkers(i) = Nothing
                        Next
                        mv_oSOF = New SOFx(JPEG_Marker.SOF0, Me(JPEG_Marker.SOF0, 0).Data)
                        aMarkers = Nothing
                        mv_bDirty = True
                     Case Else
                        Throw New NotSupportedException(String.Format(_Resources(0), _SubSampling.ToString().Substring(9, 5).Replace("_"c, ":"c)))
                  End Select
            End Select

            ' After re-encoding, existing Exif data is updated. A SmartTIFF is first read in full
            ' from its marker, then ColorSpace is set to 1 (sRGB in Exif) and the interoperability
            ' index is rewritten.
            If _Tiff IsNot Nothing AndAlso _Tiff.ExifExists() Then
               If TypeOf _Tiff Is SmartTIFF Then
                  ReadExifMarker(_ExifMarker)
               End If

               ' The cast relies on the Exif IFD being present, which ExifExists checked above.
               Dim oIFD As IFD = CType(_Tiff.GetIFDByDef(IFDPos.ExifIFD), IFD)
               oIFD.TagAdd(ExifTag.ColorSpace, 1, TIFF_IFDType.Auto)
               oIFD = CType(_Tiff.GetIFDByDef(IFDPos.IOPIFD), IFD)
               If oIFD IsNot Nothing Then
                  oIFD.TagAdd(ExifTag.InteroperabilityIndex, "QĻȹ", TIFF_IFDType.Auto)
               End If

               ' _ICCExists is cleared, and each APP2 marker whose upper-cased leading text
               ' matches the compared value is deleted.
               If _ICCExists Then
                  Dim aICCMarkers As JPEGMarker() = Markers(JPEG_Marker.APP2)
                  _ICCExists = False
                  For i As Integer = 0 To aICCMarkers.GetUpperBound(0)
                     Dim oData As Binary = aICCMarkers(i).Data
                     If oData.getASCIIZ(0, 0).ToUpper() = "" Then
                        MarkerDelete(aICCMarkers(i))
                        mv_bDirty = True
                     End If
                     oData = Nothing
                  Next
               End If
            End If
         End Set
      End Property

   End Class

End Namespace
