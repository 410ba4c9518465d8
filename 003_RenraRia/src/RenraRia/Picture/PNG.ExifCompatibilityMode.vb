Namespace RenraRia.Picture
  Partial Public Class PNG
    ''' <summary>
    ''' Which chunk holds the Exif data: the "exif" profile of this program or ExifTool's "Raw profile type exif" text chunk.
    ''' </summary>
    Protected Enum ExifCompatibilityMode
      None
      IxteRio
      ExifTool
    End Enum
  End Class
End Namespace
