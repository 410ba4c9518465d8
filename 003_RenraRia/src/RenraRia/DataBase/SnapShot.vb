' Abstract Table subclass that adds no members of its own; its only constructor is protected and
' simply runs Table's parameterless constructor.
Option Strict On
Option Explicit On
Option Infer Off

Namespace RenraRia.DataBase
  Public MustInherit Class SnapShot : Inherits Table
#Region "Private_classes"
    
#End Region

  #Region "Members"
    
  #End Region

  #Region "Constructors"
    Protected Sub New()
      MyBase.New()
    End Sub
  #End Region

  #Region "Methods"
    
  #End Region

  #Region "Properties"
    

  #End Region

  #Region "Shared_properties"

  #End Region

  #Region "Shared_methods"
    
  #End Region
  End Class
End Namespace
