' Holds an ICC profile tag signature and maps it to a readable description. The constructor or the
' Name property sets the signature in one shared field, and Description reads that field each time
' it is called. Description checks the name against a fixed list of signature strings and returns
' the text for the first match. Names not in the list come back unchanged.
Namespace RenraRia.Picture.ColorProfile
Public Class ICCTag
    ''' <summary>
    ''' The name is stored as given, with no check on length or content, so an empty string or
    ''' Nothing is accepted.
    ''' </summary>
    Public Sub New(ByVal Name As String)
        _Name = Name
    End Sub

#Region "Variables/Properties"
    ''' <summary>
    ''' Backing field for both properties. Description reads it on every call, so setting Name later
    ''' also changes the Description result.
    ''' </summary>
    Dim _Name As String
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property
#End Region

#Region "Description"
    ''' <summary>
    ''' Computed on each read with no caching. The result is fixed text for a listed signature, an
    ''' empty string for some listed signatures, or the name itself.
    ''' </summary>
    Public ReadOnly Property Description() As String
        Get
            Select Case _Name
                ' An empty name returns an empty string. In Visual Basic, Nothing compares equal
                ' to "", so a Nothing name lands here too.
                Case "", "", ""
                    Return ""
                Case ""
                    Return "ICC Profile Version 4: CMM Type"
                Case ""
                    Return "ICC Profile Version 2"
                Case ""
                    Return ""
                ' Select Case stops at the first matching Case. For a signature listed more than
                ' once, only the earliest text is returned; for example, "desc" yields the Version
                ' 4 description.
                Case "desc"
                    Return "ICC Profile Version 4: Description"
                Case "desc"
                    Return "ICC Profile Version 2: Description"
                Case "desc"
                    Return "ICC Profile Version 2: Description"
                Case "cprt"
                    Return "ICC Profile Version 4: Copyright"
                Case "cprt"
                    Return "ICC Profile Version 2: Copyright"
                Case "cprt"
                    Return "Profile copyright information, encoded as either a textType or multiLocalizedUnicodeType."
                ' These descriptions carry no profile version prefix.
                Case "wtpt"
                    Return "Media White Point"
                Case "bkpt"
                    Return "Media Black Point"
                Case "rXYZ"
                    Return "ICC Profile Version 2: Red matrix (absolute)"
                Case "gXYZ"
                    Return "ICC Profile Version 2: Green matrix (absolute)"
                Case "bXYZ"
                    Return "ICC Profile Version 2: Blue matrix (absolute)"
                Case "kXYZ"
                    Return "ICC Profile Version 2: Black matrix (absolute)"
                Case "lumi"
                    Return "Luminance of the viewing environment"
                Case "rTRC"
                    Return "ICC Profile Version 2: Red tone response curve"
                Case "gTRC"
                    Return "ICC Profile Version 2: Green tone response curve"
                Case "bTRC"
                    Return "ICC Profile Version 2: Blue tone response curve"
                Case "kTRC"
                    Return "ICC Profile Version 2: Black tone response curve"
                Case "chad"
                    Return "Chromatic Adaptation Tag"
                Case "chrm"
                    Return "Chromaticity tag"
                Case "tech"
                    Return "Technology Tag"
                Case "meas"
                    Return "Measurement Tag"
                Case "view"
                    Return "Viewing Condition Tag"
                Case "dmnd"
                    Return "0x646D6E64 ('dmdd')"
                Case "dmdd"
                    Return "0x646D6464 ('dmnd')"
                ' These signatures return an empty string rather than the signature itself, so
                ' callers must handle an empty description for a known tag.
                Case "B2A0"
                    Return ""
                Case "A2B0"
                    Return ""
                Case "A2B1"
                    Return ""
                Case "A2B2"
                    Return ""
                Case "B2A1"
                    Return ""
                Case "B2A2"
                    Return ""
                Case "gamt"
                    Return "0x67616D74 (' %WeldError')"
                Case "gamt"
                    Return ""
                Case "pre0"
                    Return ""
                Case "pre1"
                    Return ""
                Case "pre2"
                    Return ""
                Case "ciis"
                    Return ""
                Case "bfd"
                    Return ""
                Case "bfd"
                    Return ""
                Case "bfd"
                    Return ""
                Case "targ"
                    Return ""
                Case "targ"
                    Return ""
                Case "tar0"
                    Return ""
                Case "tar1"
                    Return ""
                Case "tar2"
                    Return ""
                Case "tbas"
                    Return "Temical Based Colorant Information"
                Case "c2sp"
                    Return ""
                Case "s2cp"
                    Return ""
                ' A signature not listed above, for example "XYZ1", is returned unchanged as its
                ' own description.
                Case Else
                    Return _Name
            End Select
        End Get
    End Property
#End Region

End Class
End Namespace
