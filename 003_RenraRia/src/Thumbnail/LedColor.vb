Namespace Thumbnail

    ''' <summary>
    ''' Kennzeichen (LEDs) eines Vorschaubildes für die vorhandenen Metadaten. Der Wert ist der Index des Pinsels
    ''' in den Farben der Ansicht (View.InitDefaultColorMapping), passend zur Rahmenfarbe, mit der DrawLED ihn umrandet.
    ''' </summary>
    Public Enum LedColor
        Exif = 2
        IPTC = 3
        XMP = 4
        ICC = 5
    End Enum

End Namespace
