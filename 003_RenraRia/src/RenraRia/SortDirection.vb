' Sort direction as a sign: Asc is 1 and Dsc is -1.
Namespace RenraRia
Namespace Enums
  Public Enum SortDirection
    [Asc] = 1
    [Dsc] = -1
  End Enum
End Namespace
End Namespace
