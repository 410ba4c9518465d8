' Numbers the maker-note makers from 0 to 34 in steady sequence, with None at zero.
Namespace RenraRia.Picture
    Public Enum MakerNoteManufaktor As Integer
        None = 0
        Camera = 1
        Canon = 2
        Casio = 3
        ''' <summary>
        ''' Casio2 is a value of its own, so a test for Casio alone does not match it.
        ''' </summary>
        Casio2 = 4
        Epson = 5
        FujiFilm = 6
        GeneralImaging = 7
        Hasselblad = 8
        JKKodak = 9
        JVC = 10
        ''' <summary>
        ''' Kodak (11) and JKKodak (9) are also separate values.
        ''' </summary>
        Kodak = 11
        KonikaMinolta = 12
        Leica = 13
        Mamiya = 14
        Minox = 15
        Nikon = 16
        Olympus = 17
        Panasonic = 18
        Pentax = 19
        Ricoh = 20
        Rollei = 21
        Samsung = 22
        Sanyo = 23
        Sigma = 24
        Supra = 25
        Sony = 26
        Sylkypix = 27
        Yakumo = 28
        SonyEricsson = 29
        DSCMaker = 30
        DJI = 31
        Motorola = 32
        Apple = 33
        OM = 34
    End Enum
End Namespace
