' Opens a fixed local test file read-only as a BMFF object, then discards it.
Imports System.IO

Namespace RenraRia.Picture.ISO

Public Module Test

    Public Sub OpenTestFile()

        Dim bmff As BMFF = New BMFF("C:\temp\test.iso", System.IO.FileMode.Open, System.IO.FileAccess.Read)

    End Sub

End Module

End Namespace
