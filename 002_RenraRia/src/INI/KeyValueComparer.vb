' Orders Key objects by their Value text, ascending or descending, optionally ignoring case; the
' parameterless constructor gives ascending, case-insensitive order.
Imports INI

Namespace INI
Public Class KeyValueComparer
    Implements IComparer(Of Key)

    Public Enum DirectionEnum
        ASC = 1
        DSC = -1
    End Enum


    Private _Direction As DirectionEnum = KeyValueComparer.DirectionEnum.ASC '< ASC
    Private _IgnoreCase As Boolean = True


    Sub New()
    End Sub

    Sub New(direction As DirectionEnum, Optional ignoreCase As Boolean = True)
        _Direction = direction
        _IgnoreCase = ignoreCase
    End Sub


    Public Function Compare(x As Key, y As Key) As Integer Implements IComparer(Of Key).Compare
        '// Compare
        If x Is y Then Return 0
        ' With DSC every result is negated, so Nothing keys move to the end and "a" against "b"
        ' becomes positive.
        If y Is Nothing Then Return 1 * _Direction
        If x Is Nothing Then Return (-1) * _Direction

        Return String.Compare(x.Value, y.Value, _IgnoreCase) * _Direction
    End Function

End Class
End Namespace
