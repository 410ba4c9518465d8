Namespace RenraRia.Picture
    ''' <summary>
    ''' Each value is the byte after an &amp;HFF prefix. In scan data, &amp;HFF followed by 00 is a
    ''' stuffed byte, not a marker, so 0 is reused for DATA and Empty.
    ''' </summary>
    Public Enum JPEG_Marker As Byte
        DATA = &H0 ' Placeholder
        Empty = &H0 ' 00 Byte New or empty
        TEM = &H1
        'SOF0 - SOF15: Start Of Frame markers
        SOF0 = &HC0
        SOF1 = &HC1 ' 01 Start Of Frame (Extended Sequential, Huffman)
        SOF2 = &HC2
        SOF3 = &HC3
        ''' <summary>
        ''' DHT and DAC take the slots that would be SOF4 and SOF12.
        ''' </summary>
        DHT = &HC4 ' Define Huffman Table Marker
        SOF5 = &HC5
        SOF6 = &HC6
        SOF7 = &HC7
        SOF8 = &HC8
        SOF9 = &HC9
        SOF10 = &HCA
        SOF11 = &HCB
        DAC = &HCC
        SOF13 = &HCD
        SOF14 = &HCE
        SOF15 = &HCF
        'RST0-RST7: Restart Markers
        RST0 = &HD0
        RST1 = &HD1
        RST2 = &HD2
        RST3 = &HD3
        RST4 = &HD4
        RST5 = &HD5
        RST6 = &HD6
        RST7 = &HD7
        ''' <summary>
        ''' SOI, EOI, TEM and RST0 to RST7 have no length field. Every other marker is followed by a
        ''' two byte big endian length that counts itself.
        ''' </summary>
        SOI = &HD8 ' Start Of Image
        EOI = &HD9 ' End Of Image
        SOS = &HDA ' Start Of Scan begins a top-to-bottom scan of the image
        DQT = &HDB ' Define Quantization Table Marker
        DNL = &HDC ' Define Number of Lines
        DRI = &HDD ' Define Restart Interval
        DHP = &HDE
        EXP = &HDF
        ' APP0 - APPF: Application Markers
        APP0 = &HE0
        APP1 = &HE1
        APP2 = &HE2
        APP3 = &HE3
        APP4 = &HE4
        APP5 = &HE5
        APP6 = &HE6 ' 06  Application Segment
        APP7 = &HE7
        APP8 = &HE8
        APP9 = &HE9
        APP10 = &HEA
        APP11 = &HEB
        APP12 = &HEC
        APP13 = &HED 'Photoshop
        APP14 = &HEE
        APP15 = &HEF
        JPG0 = &HF0
        JPG1 = &HF1
        JPG2 = &HF2
        JPG3 = &HF3
        JPG4 = &HF4
        JPG5 = &HF5
        JPG6 = &HF6
        JPG7 = &HF7
        JPG8 = &HF8
        JPG9 = &HF9
        JPG10 = &HFA
        JPG11 = &HFB
        JPG12 = &HFC
        JPG13 = &HFD
        COM = &HFE ' Comment
        [ERROR] = &HFF ' 255
        ' Names under which other parts of the program call the same values
        APPF = APP15
        Comment = COM
        BYTE_FILL = DATA ' raw bytes (the entropy-coded data after SOS)
    End Enum
End Namespace
