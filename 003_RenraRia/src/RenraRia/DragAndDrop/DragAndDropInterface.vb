' Contract for a drag-and-drop target: DropTestType and DropTestData check an offer, and
' DropUseData applies it to a target path and returns the resulting DragDropEffects.
Imports System.Windows.Forms

Namespace RenraRia.DragAndDrop
  Public Interface DragAndDropInterface
    ReadOnly Property DropVersion As Integer

    Function DropTestType(ByVal Type As String) As Boolean

    ReadOnly Property DropType As String
    Function DropUseData(ByVal Data As String, ByVal TargetPath As String) As DragDropEffects
    Function DropTestData(ByVal Data As String, ByVal AddFolders As Boolean, ByVal AddFiles As Boolean, Optional ByVal ExtensionFilter As String() = Nothing) As Boolean
  End Interface
End Namespace
