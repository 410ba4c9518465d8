' Lets an object supply its own read-only tooltip text.
Namespace RenraRia.Dialog.Routinen.ToolTip
  Public Interface ToolTipHelper
    ReadOnly Property ToolTip As String
  End Interface
End Namespace
