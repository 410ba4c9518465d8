Imports System.Xml

Namespace RenraRia.Picture.XMP
    Partial Public Class ConvertFromTiff

        ''' <summary>
        ''' Takes the Exif tags over into the XMP document: the main image's tags (tiff:, dc:, xmp:),
        ''' the Exif IFD's (exif:) and the GPS IFD's (exif:GPS...).
        ''' </summary>
        ''' <param name="UseExisting">Leave a document that already holds Exif or TIFF data as it is.</param>
        ''' <param name="NonXMPMerge">Take all Exif tags (ConvertData.ExifAll), not only the chosen ones (ConvertData.Exif).</param>
        ''' <param name="ForcePGraphic">Not used by ConvertFromTiff.</param>
        Public Overrides Sub Import(Optional ByVal UseExisting As Boolean = False, Optional ByVal NonXMPMerge As Boolean = False, Optional ByVal ForcePGraphic As Boolean = True)
            If _Tiff Is Nothing OrElse _XML Is Nothing Then Exit Sub
            If HasDefinition() AndAlso UseExisting Then Exit Sub
            Dim tags As Convert(Of ExifTag) = If(NonXMPMerge, ConvertData.ExifAll, ConvertData.Exif)
            Dim page0 As IFD = _Tiff.GetIFDByDef(IFDPos.Page0)
            Dim exifIFD As IFD = _Tiff.GetIFDByDef(IFDPos.ExifIFD)
            For Each tag As ExifTag In tags.ConvertableItems
                If page0 IsNot Nothing AndAlso page0.TagExists(tag) Then
                    ImportTiffTag(tag)
                ElseIf exifIFD IsNot Nothing AndAlso exifIFD.TagExists(tag) Then
                    ImportExifTag(tag)
                End If
            Next
            Dim gpsIFD As IFD = _Tiff.GetIFDByDef(IFDPos.GPSIFD)
            If gpsIFD IsNot Nothing Then
                For Each tag As GPSTag In [Enum].GetValues(GetType(GPSTag))
                    If gpsIFD.TagExists(tag) Then ImportGPSTag(tag)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Takes one tag of the Exif IFD over as exif:[tag name].
        ''' </summary>
        Public Sub ImportExifTag(ByVal Tag As ExifTag)
            Dim exifIFD As IFD = _Tiff.GetIFDByDef(IFDPos.ExifIFD)
            If exifIFD Is Nothing Then Exit Sub
            Dim iTag = exifIFD.Tag(Tag)
            If iTag Is Nothing Then Exit Sub
            RemoveXMPNode(_Prefix_Exif, Tag.ToString)
            WriteProperty(ExifNode, _Prefix_Exif, Tag.ToString, _URI_Exif, TestUTF8AndConvert(iTag.Value))
        End Sub

    End Class
End Namespace
