' Declares three integer-backed enumerations for the INI namespace: four coding kinds starting at
' UnCoded, error codes in which NoError is zero, and three file layout kinds.
Namespace INI
    Public Enum CodeType As Integer
        UnCoded = 0
        Code1 = 1
        Code2 = 2
        Code3 = 3
    End Enum

    Public Enum ErrCode As Integer
        NoError = 0
        Bounds = 1
        NotFound = 2
        INIType = 3
        DataType = 4
        NotArray = 5
        CodeLength = 6
        NoSectionSelected = 7
        IO = 8
        NoWriteMode = 9
        FileNotExist = 10
        InstanceError = 11
        SectionNotFound = 12
        IsShellFolder = 13
        PlaceHolderNotFound = 14
        SectionNameErr = 15
    End Enum

    Public Enum Typ As Integer
        Standard = 0
        Windows = 1
        FixFoto = 2
    End Enum
End Namespace
