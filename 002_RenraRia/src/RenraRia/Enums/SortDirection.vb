Namespace RenraRia.Enums
''' <summary>
''' Gibt die Sortierrichtung an.
''' </summary>
Public Enum SortDirection
    ''' <summary>
    ''' Multiplying a comparison result by this keeps or reverses the order.
    ''' </summary>
    Asc = 1
    Dsc = -1
End Enum
End Namespace
