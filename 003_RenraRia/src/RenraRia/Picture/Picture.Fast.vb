Imports System.IO

Namespace RenraRia.Picture
    Partial Public Class Picture

        Protected _Exclusive As Boolean = False             ' the file was opened for a change of itself
        Protected _FastExif As FastTIFF = Nothing

        ''' <summary>
        ''' The Exif data read straight from the file (<see cref="FastTIFF"/>): only the directories, values when asked;
        ''' a picture opened Exclusive may change values in place. Nothing where the picture has no Exif.
        ''' </summary>
        Public ReadOnly Property FastExifObject As FastTIFF
            Get
                If _FastExif IsNot Nothing Then Return _FastExif
                If TypeOf _Source Is FastTIFF Then
                    _FastExif = CType(_Source, FastTIFF)
                ElseIf Not String.IsNullOrEmpty(_FileName) AndAlso System.IO.File.Exists(_FileName) Then
                    _FastExif = OpenFastExif(_FileName, _Exclusive)
                End If
                Return _FastExif
            End Get
        End Property

        ''' <summary>
        ''' Opens the Exif data of a file: a TIFF (also raw) from its start, a JPEG at the TIFF header of its APP1 Exif segment.
        ''' </summary>
        Protected Shared Function OpenFastExif(ByVal File As String, ByVal Writeable As Boolean) As FastTIFF
            Dim s As New FileStream(File, FileMode.Open, If(Writeable, FileAccess.ReadWrite, FileAccess.Read), If(Writeable, FileShare.Read, FileShare.ReadWrite))
            Try
                Dim head(3) As Byte
                If s.Read(head, 0, 4) < 4 Then s.Dispose() : Return Nothing
                If (head(0) = &H49 AndAlso head(1) = &H49) OrElse (head(0) = &H4D AndAlso head(1) = &H4D) Then
                    s.Position = 0
                    Return New FastTIFF(s, File, "TIFF", True)
                End If
                If head(0) = &HFF AndAlso head(1) = &HD8 Then
                    ' JPEG segments up to the picture data
                    Dim pos As Long = 2
                    While pos + 4 <= s.Length
                        s.Position = pos
                        Dim m(3) As Byte
                        s.Read(m, 0, 4)
                        If m(0) <> &HFF OrElse m(1) = &HDA OrElse m(1) = &HD9 Then Exit While
                        Dim length As Integer = (CInt(m(2)) << 8) Or m(3)
                        If m(1) = &HE1 AndAlso length > 8 Then
                            Dim id(5) As Byte
                            s.Read(id, 0, 6)
                            If id(0) = &H45 AndAlso id(1) = &H78 AndAlso id(2) = &H69 AndAlso id(3) = &H66 AndAlso id(4) = 0 Then
                                s.Position = pos + 10
                                Return New FastTIFF(s, File, "EXIF", True)
                            End If
                        End If
                        pos += 2 + length
                    End While
                End If
            Catch
            End Try
            s.Dispose()
            Return Nothing
        End Function

    End Class
End Namespace
