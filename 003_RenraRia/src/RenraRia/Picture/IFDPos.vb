Namespace RenraRia.Picture
    ''' <summary>
    ''' Negative values name sub IFDs; non-negative values are page indexes.
    ''' </summary>
    Public Enum IFDPos
        Unknown = -255 ' No valid position
        Page = -1
        ExifIFD = -2
        IOPIFD = -3
        GPSIFD = -4
        ''' <summary>
        ''' Not applicable for writing!
        ''' </summary>
        MakerNotesIFD = -5

        Page0 = 0
        Page1 = 1
        Page2 = 2
        Page3 = 3
        Page4 = 4
        Page5 = 5
        ' Names under which other parts of the program call the same values
        None = Page ' positions above it are page numbers, those below the sub-IFDs
        ExifGPSIFD = GPSIFD
        ExifInterOperabilityIFD = IOPIFD
        InteroperabilityIFD = IOPIFD
    End Enum
End Namespace
