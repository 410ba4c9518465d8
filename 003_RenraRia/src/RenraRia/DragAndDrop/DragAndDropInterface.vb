Imports System.Windows.Forms

Namespace RenraRia.DragAndDrop
  Public Interface DragAndDropInterface
    ReadOnly Property DropVersion As Integer

    Function DropTestType(ByVal Type As String) As Boolean

    ReadOnly Property DropType As String
    Function DropUseData(ByVal p0 As String, ByVal p1 As String) As DragDropEffects
    Function DropTestData(ByVal p0 As String, ByVal p1 As Boolean, ByVal p2 As Boolean, Optional ByVal p3 As String() = Nothing) As Boolean
  End Interface
End Namespace
