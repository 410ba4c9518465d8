' Orders Section objects by Name, ascending or descending, optionally ignoring case; the
' parameterless constructor gives ascending, case-insensitive order.
Imports INI

Namespace INI
Public Class SectionComparer
    Implements IComparer(Of Section)

    Public Enum DirectionEnum
        ASC = 1
        DSC = -1
    End Enum


    Private _Direction As DirectionEnum = SectionComparer.DirectionEnum.ASC '< ASC
    Private _IgnoreCase As Boolean = True


    Sub New()
    End Sub

    Sub New(direction As DirectionEnum, Optional ignoreCase As Boolean = True)
        _Direction = direction
        _IgnoreCase = ignoreCase
    End Sub


    Public Function Compare(x As Section, y As Section) As Integer Implements IComparer(Of Section).Compare
        '// Compare
        If x Is y Then Return 0
        ' The sign of each case is multiplied by the direction, so Nothing sections lead in ASC
        ' and trail in DSC; DSC makes "a" against "b" positive.
        If y Is Nothing Then Return 1 * _Direction
        If x Is Nothing Then Return (-1) * _Direction

        Return String.Compare(x.Name, y.Name, _IgnoreCase) * _Direction
    End Function

End Class
End Namespace
