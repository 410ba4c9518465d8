Imports INI

Namespace RenraRia.Initialization
Public Interface Initable
  Sub InitDefaults()
  Sub SaveProperties(s As Section)
  Sub LoadProperties(s As Section)
  Sub ResetProperties()

  ReadOnly Property SourceType As Type
  Property DoInit As Boolean
End Interface
End Namespace
