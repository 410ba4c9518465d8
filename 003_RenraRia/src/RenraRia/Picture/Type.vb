' Numbers picture file kinds in ranges: -1 and 0 for failure and none, photos and raw formats from
' 1, newer codecs from 50, FAST variants at their base plus 100, and 3D layouts in the thousands.
Namespace RenraRia.Picture
    Public Enum Type
        ''' <summary>
        ''' IOError is the only negative member, so any value below zero separates a read failure
        ''' from Nothing.
        ''' </summary>
        IOError = -1
        [Nothing] = 0
        'Foto's
        JPEG = 1
        TIFF = 2
        BMP = 3
        PNG = 4
        'Raw
        ORF = 5
        CR2 = 6
        NEF = 7
        PEF = 8
        ARW = 9
        ERF = 10
        DNG = 11
        NRW = 12
        RAF = 13
        CRW = 14
        SR2 = 15
        KDC = 16
        MRW = 17
        PANALEICA = 18
        SRW = 19
        MEF = 20
        PPM = 21
        _3FR = 22
        FFF = 23
        MOS = 24
        DCR = 25
        MPO = 26
        JPS = 27
        PNS = 28
        SSI = 29
        SRF = 30
        CR3 = 31
        PCD = 32
        CANONTIFFOLD = 33
        'Nieuwe codecs
        WEBP = 50
        JPEGXR = 51
        PCX = 52
        GIF = 53
        'Raw only
        RAW = 100
        ''' <summary>
        ''' Each FAST member is its base format plus 100, e.g. FASTORF 105 = ORF 5 + 100; RAF, CRW,
        ''' KDC, MRW, PCD, PCX and GIF have no FAST member.
        ''' </summary>
        FASTJPEG = 101
        FASTTIFF = 102
        FASTBMP = 103
        FASTPNG = 104
        FASTORF = 105
        FASTCR2 = 106
        FASTNEF = 107
        FASTPEF = 108
        FASTARW = 109
        FASTERF = 110
        FASTDNG = 111
        FASTNRW = 112
        FASTSR2 = 115
        FASTPANALEICA = 118
        FASTSRW = 119
        FASTMEF = 120
        FASTPPM = 121
        FAST3FR = 122
        FASTFFF = 123
        FASTMOS = 124
        FASTDCR = 125
        FASTMPO = 126
        FASTJPS = 127
        FASTPNS = 128
        FASTSSI = 129
        FASTSRF = 130
        FASTCR3 = 131
        FASTCANONTIFFOLD = 133
        'Nieuwe codecs
        FASTWEBP = 150
        FASTJPEGXR = 151
        '3d Formaten
        JPEG3DParallel = 1001
        JPEG3DCross = 1002
        JPEG3DSBSParallel = 1003
        JPEG3DSBSCross = 1004
        JPEG3DSBSHDTV = 1005
        ''' <summary>
        ''' The Stereo members reuse the JPEG3D suffixes 1 to 5 on a 2000 base instead of 1000.
        ''' </summary>
        StereoParallel = 2001
        StereoCross = 2002
        StereoSBSParallel = 2003
        StereoSBSCross = 2004
        StereoSBSHDTV = 2005
    End Enum
End Namespace
