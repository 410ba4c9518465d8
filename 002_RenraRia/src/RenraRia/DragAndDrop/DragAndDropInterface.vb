' Contract for drop handlers. DropTestType and DropTestData give Boolean checks against an
' AsLavishScript string, while DropUseData applies dropped string data and reports the resulting
' DragDropEffects.
Imports System.Windows.Forms

Namespace RenraRia.DragAndDrop
Public Interface DragAndDropInterface

    ReadOnly Property DropVersion() As Integer
    Function DropTestType(ByVal AsLavishScript As String) As Boolean
    ReadOnly Property DropType() As String
    Function DropUseData(ByVal Data As String, ByVal AsLavishScript As String) As DragDropEffects
    Function DropTestData(ByVal AsLavishScript As String, _
                              ByVal TestForVis As Boolean, ByVal TestForHide As Boolean, Optional ByVal TarList As String() = Nothing) As Boolean
End Interface
End Namespace
