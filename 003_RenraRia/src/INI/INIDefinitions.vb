Namespace INI

''' <summary>
''' Type of the INI
''' </summary>
''' <remarks>WPSetup uses only Fixfoto and autom. converts it into standard</remarks>
Public Enum Typ
  Standard = 0
  Windows = 1
  FixFoto = 2
End Enum


Public Enum CodeType
  UnCoded
  Code1
  Code2
  Code3
End Enum

Public Enum ErrCode
  NoError
  Bounds
  NotFound
  INIType
  DataType
  NotArray
  CodeLength
  NoSectionSelected
  IO
  NoWriteMode
  FileNotExist
  InstanceError
  SectionNotFound
  IsShellFolder
  PlaceHolderNotFound
  SectionNameErr
End Enum

''' <summary>
''' Trennzeichen (Zeichencode) für Listen in Fehlermeldungen.
''' </summary>
Public Enum ListSeparators As Integer
  KeyValues = 44
End Enum

''' <summary>
''' Fehlernummern, die FileBase an den ErrorContainer meldet (vbObjectError + ErrCode).
''' </summary>
Public Enum INIERR As Integer
  SAVE_ERROR = -2147221496
  ACTIVE_SECTION_OBSOLETE = -2147221497
  SECTION_NOKEY = -2147221492
  INVALID_SECTION_NAME = -2147221489
End Enum
End Namespace
