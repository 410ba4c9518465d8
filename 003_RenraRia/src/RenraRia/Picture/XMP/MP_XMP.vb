Namespace RenraRia.Picture.XMP
    <Flags()>
    Public Enum MWGRegionType
        ''' <summary>
        ''' Nothing is its own bit (&amp;H10), not 0, so it can combine with other flags, and a
        ''' value of 0 prints as "0".
        ''' </summary>
        [Nothing] = &H10
        Face = &H1
        Pet = &H2
        Focus = &H4
        BarCode = &H8
        'mwg-region
    End Enum
    '-----------------------------------------------------------------------------------------------------------------------------
    'Optimizations
    '-----------------------------------------------------------------------------------------------------------------------------
    Public Enum Optimize
        [Default]
        No
        CR
        LF
        Space
        Individual
        ''' <summary> BuildXMP keeps the packet text as it is, without the UTF-8 round trip. </summary>
        OptimizeIPTC
    End Enum
End Namespace
