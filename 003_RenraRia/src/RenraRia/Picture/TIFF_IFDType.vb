Namespace RenraRia.Picture
    ''' <summary>
    ''' Item sizes are 1, 1, 2, 4, 8, 1, 1, 2, 4, 8, 4 and 8 bytes for codes 1 to 12. Values of up
    ''' to 4 bytes sit inline in the entry, e.g. two SHORTs.
    ''' </summary>
    Public Enum TIFF_IFDType As UShort
        [Unknown] = 0
        [Empty] = 0
        [BYTE] = 1
        [ASCIIZ] = 2 ' ASCII string with final NULL character (C-style ascii string ended with '\0')
        [SHORT] = 3
        [LONG] = 4
        ' fraction: numerator (Long as UInteger), denominator (Long as UInteger) '
        [RATIONAL] = 5
        [SBYTE] = 6
        [UNDEFINED] = 7 ' 8 bit array with unknown content
        SSHORT = 8
        SLONG = 9
        ' fraction: numerator (SLong as SInteger), denominator (SLong as SInteger) '
        SRATIONAL = 10
        [FLOAT] = 11
        [DOUBLE] = 12

        ' Internaly used
        SUBIFD = 13
        UTF8 = 129 'IPTC UTF-8 new Unicode String
        ' Names under which other parts of the program call the same types
        NONE = Unknown
        Auto = Unknown
        ASCII = ASCIIZ
        [STRING] = ASCIIZ
        Baseline_ASCII = ASCIIZ
        Baseline_UNDEFINED = UNDEFINED
        Fraction = RATIONAL
        UFRAC = RATIONAL
        uuRATIONAL = RATIONAL
        SFRAC = SRATIONAL
        SFraction = SRATIONAL
        ssRATIONAL = SRATIONAL
        ssLONG = SLONG
        IFD = SUBIFD
        STRING_UTF8 = UTF8
        TIFF_BYTE = [BYTE]
        TIFF_ASCII = ASCIIZ
        TIFF_SHORT = [SHORT]
        TIFF_LONG = [LONG]
        TIFF_RATIONAL = RATIONAL
        TIFF_SBYTE = [SBYTE]
        TIFF_UNDEFINED = UNDEFINED
        TIFF_SSHORT = SSHORT
        TIFF_SLONG = SLONG
        TIFF_SRATIONAL = SRATIONAL
        TIFF_FLOAT = [FLOAT]
        TIFF_DOUBLE = [DOUBLE]
        TIFF_IFD = SUBIFD
        TIFF_UTF8 = UTF8
    End Enum
End Namespace
