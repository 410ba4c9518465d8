Namespace RenraRia.Picture
	Partial Public Class Tiff
		''' <summary>
		''' The IFDs of every page and their tags as text.
		''' </summary>
		Public Function [Structure](Optional Level As Integer = 0, Optional IndentText As String = vbTab, Optional Separator As Char = " "c) As String Implements MetaPicture.Structure
			Dim s As New System.Text.StringBuilder
			Dim i As IFD = mv_IFD
			While i IsNot Nothing
				s.Append(IFDStructure(i, Level, IndentText, Separator))
				i = i.Child
			End While
			Return s.ToString
		End Function
	End Class
End Namespace
