Namespace RenraRia.Picture

    Partial Public Class IFDTag

#Region " Public methods "

        ''' <summary>
        ''' Returns the TIFF_IFDType for a given GPS tag.
        ''' </summary>
        ''' <param name="TagNr">A GPSTag</param>
        ''' <returns>TIFF_IFDType.Unknown if unknown or not a GPS tag</returns>
        Public Shared Function GPSValueType(TagNr As GPSTag) As TIFF_IFDType
            ' The returned type decides how a tag's value bytes are decoded and written. Any value
            ' without a Case here, including a number cast to GPSTag that is not a GPS tag, gives
            ' Unknown instead of throwing, so callers must handle Unknown.
            Select Case TagNr
                Case GPSTag.VersionID : Return TIFF_IFDType.BYTE ' Always 2.2.2.0 for Exif 2.21
                Case GPSTag.LatitudeRef : Return TIFF_IFDType.ASCIIZ ' N or S. Optional
                ' RATIONAL is unsigned, so the hemisphere comes only from LatitudeRef. For
                ' example, 33°52'4" S is stored as 33/1, 52/1, 4/1 with the reference "S".
                Case GPSTag.Latitude : Return TIFF_IFDType.RATIONAL ' Optional
                Case GPSTag.LongitudeRef : Return TIFF_IFDType.ASCIIZ ' E or W. Optional
                Case GPSTag.Longitude : Return TIFF_IFDType.RATIONAL ' Optional.
                ' Altitude cannot be negative, so a depth of 12.5 m below sea level is written as
                ' Altitude 25/2 with AltitudeRef 1.
                Case GPSTag.AltitudeRef : Return TIFF_IFDType.BYTE ' 0: above sea level. 1: below sea level. Default=0. Optional
                Case GPSTag.Altitude : Return TIFF_IFDType.RATIONAL ' Optional
                Case GPSTag.TimeStamp : Return TIFF_IFDType.RATIONAL ' Coordinated Universal Time (UTC).  ( hr, min, sec )
                Case GPSTag.Satellites : Return TIFF_IFDType.ASCIIZ ' Optional
                Case GPSTag.Status : Return TIFF_IFDType.ASCII ' A: measurement in progress, V: interoperabilty. Optional
                Case GPSTag.MeasureMode : Return TIFF_IFDType.ASCIIZ ' 2: 2-dimensional measurement, 3: 3-dimensional measurement
                Case GPSTag.DOP : Return TIFF_IFDType.RATIONAL ' Data degree of performance
                Case GPSTag.SpeedRef : Return TIFF_IFDType.ASCIIZ ' K: kilometers per hour, M: miles per hour, N: knots. Default value = K
                Case GPSTag.Speed : Return TIFF_IFDType.RATIONAL ' Speed of GPS receiver
                Case GPSTag.TrackRef : Return TIFF_IFDType.ASCIIZ ' T: direction true, M: direction magnetic. Default = T
                Case GPSTag.Track : Return TIFF_IFDType.RATIONAL ' The direction in which the object is moving. The range of values is from 0.00 to 359.99.
                Case GPSTag.ImgDirectionRef : Return TIFF_IFDType.ASCIIZ ' T: direction true, M: direction magnetic. Default = T
                Case GPSTag.ImgDirection : Return TIFF_IFDType.RATIONAL ' The direction to which the image points. The range of values is from 0.00 to 359.99.
                Case GPSTag.MapDate : Return TIFF_IFDType.ASCIIZ
                Case GPSTag.DestLatitudeRef : Return TIFF_IFDType.ASCIIZ ' Destination. N: north latitude. S: south latitude
                Case GPSTag.DestLatitude : Return TIFF_IFDType.RATIONAL ' Destination Latitude. Values are Degrees, Minutes, and Seconds (DMS)
                Case GPSTag.DestLongitudeRef : Return TIFF_IFDType.ASCIIZ ' Destination. E: east longitude. W: west longitude
                Case GPSTag.DestLongitude : Return TIFF_IFDType.RATIONAL ' Destination Longitude. Values are Degrees, Minutes, and Seconds (DMS)
                Case GPSTag.DestBearingRef : Return TIFF_IFDType.ASCIIZ ' T: direction true, M: direction magnetic. Default = T
                Case GPSTag.DestBearing : Return TIFF_IFDType.RATIONAL ' Bearing to destination. The range of values is from 0.00 to 359.99.
                Case GPSTag.DestDistanceRef : Return TIFF_IFDType.ASCIIZ ' K: kilometers per hour, M: miles per hour, N: knots. Default value = K
                Case GPSTag.DestDistance : Return TIFF_IFDType.RATIONAL ' Distance to destination
                ' UNDEFINED values are kept as raw bytes and are not read as null-terminated text.
                Case GPSTag.ProcessingMethod : Return TIFF_IFDType.UNDEFINED
                Case GPSTag.AreaInformation : Return TIFF_IFDType.UNDEFINED
                Case GPSTag.DateStamp : Return TIFF_IFDType.ASCIIZ ' Date with format YYYY:MM:DD. Optional
                ' This is the only GPS tag stored as SHORT.
                Case GPSTag.Differential : Return TIFF_IFDType.SHORT ' Differential correction. 0: measurement without differential correction. 1: differential correction applied. Optional
                Case Else : Return TIFF_IFDType.Unknown
            End Select
        End Function


#End Region

    End Class

End Namespace
