Namespace RenraRia.Picture
    ' Members the metadata screens (Info, XMP, ICC, Places, structure dump) call on a picture.
    Partial Public Class Picture

        ''' <summary>
        ''' The picture may not be changed: it has no file, or its file is write-protected.
        ''' </summary>
        Public Function IsReadOnly() As Boolean
            If String.IsNullOrEmpty(_FileName) OrElse Not IO.File.Exists(_FileName) Then Return True
            Return New IO.FileInfo(_FileName).IsReadOnly
        End Function

        ''' <summary>
        ''' The thumbnail the Exif data holds, from page 'Page' on; Nothing where it holds none.
        ''' </summary>
        Public Function GetExifThumbnail(ByVal Page As Integer) As Bitmap
            Dim t As Tiff = ExifObject
            If t Is Nothing Then Return Nothing
            For i As Integer = Math.Max(Page, 0) To t.Pages - 1
                If t.Page(i).ThumbNailExists Then
                    Try
                        Using m As New IO.MemoryStream(t.Page(i).ThumbNail.toArray)
                            Using img As Image = Image.FromStream(m)
                                Return New Bitmap(img)
                            End Using
                        End Using
                    Catch ex As ArgumentException
                        Return Nothing
                    End Try
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' The XMP side car file (<see cref="XMPSideCarFileName"/>) as it is stored; Nothing where there is none.
        ''' </summary>
        Public Function ReadSideCar() As Binary
            If Not HasXMPSideCar() Then Return Nothing
            Return New Binary(IO.File.ReadAllBytes(XMPSideCarFileName), Nothing, String.Empty, BinaryCharSet.UTF8, -1)
        End Function

        ''' <summary>
        ''' The structure of the file as text (markers or directories, one line each, indented by level); Nothing where
        ''' the format's reader gives none.
        ''' </summary>
        Public Function [Structure](Optional ByVal Level As Integer = 0, Optional ByVal IndentText As String = vbTab, Optional ByVal Separator As Char = " "c) As String
            If TypeOf _Source Is MetaPicture Then Return CType(_Source, MetaPicture).Structure(Level, IndentText, Separator)
            If _Source Is Nothing Then Return Nothing
            Try
                Return CStr(_Source.Structure(Level, IndentText, Separator))
            Catch ex As MissingMemberException
                Return Nothing
            End Try
        End Function

    End Class
End Namespace
