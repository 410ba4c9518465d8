' One search condition: Test checks a value, and Value exposes it as text.
Imports RenraRia.Dialog.Routinen.ListBasics
Imports Batch

Namespace Search
  Public Interface SearchDefinition
    Function Test(Value As Object) As Boolean
    ReadOnly Property Value As String
  End Interface
End Namespace
