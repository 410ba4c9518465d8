' Comparison operators for record comparisons; Equal is last, with value 5.
Imports RenraRia.Enums

Namespace RenraRia.DataBase
Namespace CompareRecord
  Public Enum eOperator
    NotEqual
    GreaterEqual
    Greater
    SmallerEqual
    Smaller
    [Equal]
  End Enum
End Namespace
End Namespace
