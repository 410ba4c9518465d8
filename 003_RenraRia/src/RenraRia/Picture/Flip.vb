Namespace RenraRia.Picture
    ''' <summary>
    ''' None is 0, so an unset Flip field means no flip.
    ''' </summary>
    Public Enum Flip As Integer
        ''' <summary>
        ''' No Flip
        ''' </summary>
        None
        ''' <summary>
        ''' Horizontal Flip
        ''' </summary>
        Horizontal
        ''' <summary>
        ''' Vertical Flip
        ''' </summary>
        Vertical
    End Enum
End Namespace
