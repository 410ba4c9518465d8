' Contract for objects whose settings have defaults, can be reset, and persist to an INI Section.
Imports INI

Namespace RenraRia.Initialization
Public Interface Initable
  Sub InitDefaults()
  Sub SaveProperties(section As Section)
  Sub LoadProperties(section As Section)
  Sub ResetProperties()

  ReadOnly Property SourceType As Type
  Property DoInit As Boolean
End Interface
End Namespace
