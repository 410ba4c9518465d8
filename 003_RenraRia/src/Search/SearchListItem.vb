' A search entry that is also a coloured batch list item. It adds the compared variable, the
' compare method, the OR/AND link, the expected SearchFind result and its SearchDefinition.
Imports RenraRia.Dialog.Routinen.ListBasics
Imports Batch

Namespace Search
  Public Interface SearchListItem
    Inherits BatchListItem, ColorListItem

    Property Variable As String
    ReadOnly Property Failed As Boolean
    Property Compare As CompareMethod
    ReadOnly Property MetaType As Batch.MetaType
    Property Link As SearchBoolean
    Property FindIt As SearchFind
    Function Test(Value As Object) As Boolean
    Function IsEmpty() As Boolean
    ReadOnly Property SearchDefinition As SearchDefinition
  End Interface
End Namespace
