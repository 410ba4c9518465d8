' Enums for batch work: which metadata block an entry targets, which extra action to run, which
' way XMP data moves, and whether data goes to Exif or IPTC.
Imports RenraRia.Dialog.Routinen.ListBasics

Namespace Batch

Public Enum MetaType
  NoAction = -1
  EXIF = 0
  IPTC = 1
  XMP = 2
  GPS = 3
  Misc = 100 'z.B. DPI oder Name . für neu, Name ändern
End Enum

Public Enum MiscAction
  NoAction = 0
  ExifDelete = 1
  ''' <summary>
  ''' Unnumbered members count up from ExifDelete = 1, so IPTCDelete is 2 and TimeShift is 36, and
  ''' inserting a member shifts every later value.
  ''' </summary>
  IPTCDelete
  XMPDelete
  DPI
  ExifCreate
  JPEGThumbDelete
  JPEGThumbCreate
  ExifThumbDelete
  ExifThumbCreate
  JPEGApp13Delete
  JPEGCommentDelete
  ExifAutoRotate
  RotateLeft
  RotateRight
  IPTCCharSetToUTF8
  IPTCCharSetToSystem
  IPTCCharSetToISO8859_1
  IPTCCharSetToISO8859_15
  IPTCCharSetToMacintoshWestEurope
  ExifCharSet2System
  ExifCharSet2UTF8
  XMPImportTile
  GPSDataDBInsert
  GPSDataDelete
  XMPAFAreaImport
  XMPFaceMP2MWG
  XMPFaceMWG2MP
  XMPFace2PicFile
  XMPPet2PicFile
  ExifAFArea2PicFile
  CSVImport
  dBASEImport
  PicSuccess2List
  PicError2List
  PicAllways2List
  TimeShift

End Enum

Public Enum XMPAction
  NoAction
  ToXMP
  FromXMP
  Delete
End Enum

Public Enum Direction
  NoAction = -1
  ToExif
  ToIPTC
End Enum
End Namespace
