Namespace RenraRia.Picture
    ''' <summary>
    ''' Numbers are only valid inside the GPS IFD and overlap ExifTag and StimTag values.
    ''' </summary>
    Public Enum GPSTag As UShort
        VersionID = &H0 '  GPS tag version
        ''' <summary>
        ''' Ref tags hold one ASCII letter plus NUL; "S" or "W" makes the coordinate negative.
        ''' </summary>
        LatitudeRef = &H1 ' North or South Latitude
        ''' <summary>
        ''' Latitude and Longitude are three rationals: degrees, minutes, seconds. Example: 48/1,
        ''' 8/1, 3000/100 is 48 + 8/60 + 30/3600 = 48.1417.
        ''' </summary>
        Latitude = &H2 '  Latitude
        LongitudeRef = &H3 '  East or West Longitude
        Longitude = &H4 '  Longitude
        ''' <summary>
        ''' AltitudeRef 0 means above sea level; 1 means below and negates Altitude.
        ''' </summary>
        AltitudeRef = &H5 '  Altitude reference
        Altitude = &H6 '  Altitude
        TimeStamp = &H7 '  GPS time (atomic clock)
        Satellites = &H8 '  GPS satellites used for measurement
        Status = &H9 '  GPS receiver status
        MeasureMode = &HA '  GPS measurement mode
        DOP = &HB '  Measurement precision
        SpeedRef = &HC '  Speed unit
        Speed = &HD '  Speed of GPS receiver
        TrackRef = &HE '  Reference for direction of movement
        Track = &HF '  Direction of movement
        ImgDirectionRef = &H10 '  Reference for direction of image
        ImgDirection = &H11 '  Direction of image
        MapDate = &H12 '  Geodetic survey data used
        DestLatitudeRef = &H13 '  Reference for latitude of destination
        DestLatitude = &H14 '  Latitude of destination
        DestLongitudeRef = &H15 '  Reference for longitude of destination
        DestLongitude = &H16 '  Longitude of destination
        DestBearingRef = &H17 '  Reference for bearing of destination
        DestBearing = &H18 '  Bearing of destination
        DestDistanceRef = &H19 '  Reference for distance to destination
        DestDistance = &H1A '  Distance to destination
        ProcessingMethod = &H1B '  Name of GPS processing method
        AreaInformation = &H1C '  Name of GPS area
        DateStamp = &H1D '  GPS date
        Differential = &H1E
        ' Names under which other parts of the program call the same values
        GPSVersionID = VersionID
        GPSLatitudeRef = LatitudeRef
        GPSLatitude = Latitude
        GPSLongitudeRef = LongitudeRef
        GPSLongitude = Longitude
        GPSTimeStamp = TimeStamp
        GPSDestLatitudeRef = DestLatitudeRef
        GPSDestLatitude = DestLatitude
        GPSDestLongitudeRef = DestLongitudeRef
        GPSDestLongitude = DestLongitude
        GPSDateStamp = DateStamp
    End Enum
End Namespace
