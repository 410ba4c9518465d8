' Names one Exif tag with its directory and an array position, -1 by default; ToString reads the
' tag through GPSTag when the directory is GPSIFD.
Option Explicit On
Option Strict On
Option Infer Off

Imports RenraRia.Picture

Namespace Batch
Public Class ExifTagInfo

 Public Tag As ExifTag 'base of IFDPos
 Public IFDPos As IFDPos = IFDPos.Page0

 Public ArrayPos As Integer = -1

 Public Overrides Function ToString() As String
  Select Case IFDPos
   Case IFDPos.GPSIFD : Return CType(CType(Tag, RenraRia.Picture.GPSTag), System.Enum).ToString
   Case Else : Return CType(Tag, System.Enum).ToString
  End Select
 End Function

End Class
End Namespace
