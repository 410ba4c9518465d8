Namespace RenraRia.Picture.ISO
    Public Enum HandlerType
        ''' <summary>
        ''' Members after null count up from it, so vide is 1 and auxv is 5; inserting a member
        ''' renumbers the rest.
        ''' </summary>
        null = 0
        vide ' Video track
        soun ' Audio track
        hint ' Hint track
        meta ' Timed Metadata track
        auxv ' Auxiliary Video track
    End Enum
End Namespace
