' Chroma sampling bytes, with the horizontal factor in the high nibble and the vertical in the
' low, e.g. &H22 is 2 by 2, that is 4:2:0.
Namespace RenraRia.Picture
    Public Enum SubSampling As Byte
        Sampling_4_4_4 = &H11
        ''' <summary>
        ''' Gray shares &amp;H11 with 4:4:4, so the byte alone cannot tell them apart.
        ''' </summary>
        Sampling_4_4_4_Gray = &H11
        Sampling_4_4_0 = &H12
        Sampling_4_4_1 = &H14
        Sampling_4_2_2 = &H21
        Sampling_4_2_0 = &H22
        Sampling_4_2_1 = &H24
        Sampling_4_1_1 = &H41
        Sampling_4_1_0 = &H42
        ' Names under which other parts of the program call the same values
        S411 = Sampling_4_1_1
        SubSampling_444 = Sampling_4_4_4
        SubSampling_420 = Sampling_4_2_0
        YCbCr420 = Sampling_4_2_0
        _420 = Sampling_4_2_0
        YCbCr422 = Sampling_4_2_2
        _422 = Sampling_4_2_2
    End Enum
End Namespace
