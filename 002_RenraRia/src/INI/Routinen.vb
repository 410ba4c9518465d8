' Declares shared enumerations and interfaces that have no behavior of their own. They cover INI
' error codes, coding kinds and file flavors, operating system identifiers, list item contracts
' for text, bold, image and colors, and a set of date/time format kinds.
Imports System.Windows.Forms

#Region "INI File"
Namespace INI
    ''' <summary>
    ''' Members take values from 0 upward in declaration order, so NoError is 0, and inserting or
    ''' reordering members shifts any numeric codes that are stored or compared.
    ''' </summary>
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

    Public Enum CodeType
        UnCoded
        Code1
        Code2
    End Enum

    Public Enum IniType
        Standard
        Windows
        FixFoto
    End Enum
End Namespace
#End Region

Namespace RenraRia.Dialog.Routinen

    ''' <summary>
    ''' Undefined comes first and is therefore 0, which is the value an unassigned OS variable
    ''' holds.
    ''' </summary>
    Public Enum OS
        Undefined
        NotSupported
        WindowsMe
        Windows2000
        XP
        Server2003
        Vista 'Win Vista
        Server2008 'Win Server 2008
        Windows7 'Win 6.1
        Server2008R2 'R2
        Server2011
        Windows8
        Server2012
    End Enum

    Namespace ListBasics
        Public Interface ExtendedListItem

            Property Value() As String
            Property Bold() As Boolean
            Property Image() As Drawing.Image
        End Interface
        ''' <summary>
        ''' Keeps normal and selected colors as separate properties, so an item can be drawn with
        ''' different colors while it is selected.
        ''' </summary>
        Public Interface ColorListItem

            Property ForeColor() As Drawing.Color
            Property BackColor() As Drawing.Color

            Property SelectedForeColor() As Drawing.Color
            Property SelectedBackColor() As Drawing.Color
        End Interface
    End Namespace

    Namespace TimeBasics
        Public Enum DateTimeType
            Standard
            IPTCDate
            IPTCTime
            ExifDateTime
            XMPDate
            XMPDateTime
            XMPDateTimeZ
            XMPFull
            XMPStandard
            RSS
        End Enum
    End Namespace

End Namespace
