' Date and time text formats for IPTC, Exif, XMP and RSS; Standard is 0.
Namespace RenraRia.Dialog.Routinen.TimeBasics
#Region "Enums"
  Public Enum DateTimeType
    Standard
    IPTCDate
    IPTCTime
    ExifDateTime
    XMPDate
    XMPDateTime
    XMPDateTimeZ
    XMPFull
    XMPStandard
    RSS
    ExifDateTime0231
    XMPTime
  End Enum
#End Region

End Namespace
