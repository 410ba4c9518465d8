Namespace RenraRia.Picture
    Partial Public Class JPEG
        ''' <summary>
        ''' The markers of the file as text: marker, length and, for Exif, its IFDs.
        ''' </summary>
        Public Function [Structure](Optional Level As Integer = 0, Optional IndentText As String = vbTab, Optional Separator As Char = " "c) As String Implements MetaPicture.Structure
            ' Each marker becomes one line: the indent for Level, the marker name, the separator,
            ' and the byte count of its data (0 when it has none).
            Dim s As New System.Text.StringBuilder
            If mv_aMarkers IsNot Nothing Then
                For Each m As JPEGMarker In mv_aMarkers
                    s.AppendLine(Indent(Level, IndentText) & m.Marker.ToString & Separator & If(m.Data Is Nothing, 0, m.Data.Count))
                Next
            End If
            ' The Exif structure follows one level deeper, so its IFDs appear nested under the
            ' marker list.
            Dim t As Tiff = ExifObject()
            If t IsNot Nothing Then s.Append(t.Structure(Level + 1, IndentText, Separator))
            Return s.ToString
        End Function
    End Class
End Namespace
