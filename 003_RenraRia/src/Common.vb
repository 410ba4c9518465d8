' Shared delegates, enums and an interface for the editing dialogs and search. DirtyAction and
' KeyAction callbacks receive an IPTCControlWorks, so a handler knows which control changed or got
' the key. EditControl is the text-box surface that edit hosts rely on: size, selection, text, key
' and change events, and screen-point mapping. The Search namespace holds the enums used to build
' search conditions.
Imports System.ComponentModel
Imports System.Diagnostics.CodeAnalysis
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports System.Windows.Media

Public Delegate Sub DirtyAction(ByVal p As Boolean, ByVal o As IPTCControlWorks)

Public Delegate Sub KeyAction(ByVal ks As Keys, ByVal IPTC As IPTCControlWorks)

Public Enum ISOCountryMode As Byte
  All
  Name
  Code
End Enum

Public Interface EditControl
  Property Height As Integer
  Property Location As System.Drawing.Point
  Property SelectionLength As Integer
  Property SelectionStart As Integer
  Property SelectedText As String
  Property Text As String
  Property Width As Integer
  ReadOnly Property Name As String
  Property MouseWheelRedirectorAttach As Boolean

  Event KeyDown(sender As Object, e As KeyEventArgs)
  Event KeyPress(sender As Object, e As KeyPressEventArgs)
  Event Leave(sender As Object, e As EventArgs)
  Event PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs)
  Event TextChanged(sender As Object, e As EventArgs)

  Sub [Select]()
  Function PointToScreen(p As System.Drawing.Point) As System.Drawing.Point
End Interface

Public Enum ListWorks_ExifPages
  ''' <summary>
  ''' Named directories are negative and plain pages run from 0 to 10, so the sign alone tells the
  ''' two groups apart.
  ''' </summary>
  Exif = -1
  GPS = -2
  IOP = -3
  MakerNotes = -4
  MakerNotes_Sub1 = -5
  MakerNotes_Sub2 = -6
  MakerNotes_Sub3 = -7
  MakerNotes_Sub4 = -8
  MakerNotes_Sub5 = -9
  Page0 = 0
  Page1 = 1
  Page2 = 2
  Page3 = 3
  Page4 = 4
  Page5 = 5
  Page6 = 6
  Page7 = 7
  Page8 = 8
  Page9 = 9
  Page10 = 10
End Enum


Namespace Search

Public Enum SearchBoolean
  ''' <summary>
  ''' Unknown is 0, so an unset SearchBoolean is neither OR nor AND.
  ''' </summary>
  Unknown
  [OR]
  [AND]
End Enum

Public Enum SearchFind
  Unknown
  [False]
  [True]
  'Item don't exist in the data
  Empty
End Enum

Public Enum SearchMiscEnum
  NoAction
  DPIExact
  DPIArea
  ExifExist
  IPTCExist
  IPTCCharUTF8
  IPTCCharSystem
  IPTCCharOther
  XMPExist
  XMPSideCarFileExist
  FormatPortrait
  FormatLandscape
  GPSDistance
  XMPMWGFieldTitle
  XMPMWGFieldName
  XMPMWGFaceField
  XMPMWGPetField
  XMPMWGBarcodeField
  XMPMWGIndeterminateField
End Enum

Public Enum SearchTiffLocation
  Page
  Page_Unicode
  Exif
  Exif_UserComment
  IOP
  GPS
End Enum

End Namespace
