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
    End Enum
End Namespace
