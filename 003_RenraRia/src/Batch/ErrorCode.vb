' Error codes for batch tag handling, from bad data or time values to unsupported, missing, empty
' or mistyped tags.
Imports RenraRia.Dialog.Routinen.ListBasics

Namespace Batch
Public Enum ErrorCode
  Data = &H80040201
  Time = &H80040202
  TiffStructure = &H80040203
  TagNotSupported = &H80040204
  TagNotExists = &H80040205
  EmptyValue = &H80040206
  FalseDataType = &H80040207
  Type = &H80040208
End Enum
End Namespace
