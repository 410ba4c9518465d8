' Grid path-item actions and data kinds; None is 0, so an unset field means none.
Namespace RenraRia.Dialog.Routinen.Controls.Grid

  Public Enum Action
    None
    Expand
    Collapse
    Show
    Hide
    AddItem
    RemoveItem
    Clear
    Sort
    LoadData
    UnLoadData
  End Enum

  Public Enum DataType
    None
    Row
    Parameter
  End Enum
End Namespace
