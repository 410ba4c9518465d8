' Folder filter: Test checks a path, and Failed reports a failure.
Namespace Search
  Public Interface FolderSearchItem
    ReadOnly Property Failed As Boolean

    Function Test(Path As String) As Boolean

  End Interface
End Namespace
