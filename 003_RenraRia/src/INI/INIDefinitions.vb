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
End Namespace
