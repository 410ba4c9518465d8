' Contract for batch list entries: a text round trip through Save and Load, reading and writing
' each of the Exif, IPTC and XMP blocks, and a list Index.
Namespace Batch
Public Interface BatchListItem
  Function Save() As String
  Function Load(e As String) As BatchListItem
  Function ExifWrite() As Boolean
  Function ExifRead() As Boolean
  Function IPTCWrite() As Boolean
  Function IPTCRead() As Boolean
  Function XMPWrite() As Boolean
  Function XMPRead() As Boolean
  Function Write() As Boolean
  Function IPTCVariable() As String


  Property Index As Int32
End Interface
End Namespace
