' Exposes one shared, writable Optimize setting that starts at Optimize.No.
Namespace RenraRia.Picture.XMP
Public Module Control
    Public Optimize As Optimize = XMP.Optimize.No
End Module
End Namespace
