Imports System.IO

Namespace RenraRia.Picture

    ''' <summary>
    ''' Ein JPEG, gelesen für seine Metadaten direkt aus einem Datenstrom (Vorschau des FTP-Servers, Dateieigenschaften):
    ''' das Exif-Segment (APP1) als <see cref="FastTIFF"/>, das Bild und die Exif-Miniatur erst auf Anfrage.
    ''' Der Strom beginnt mit dem JPEG; ein JPEG ohne Exif-Segment wirft eine InvalidDataException.
    ''' </summary>
    Public Class FastJPEG
        Inherits FastTIFF

        Private _Picture As Bitmap = Nothing

        Public Sub New(ByVal Stream As Stream, ByVal FileName As String)
            MyBase.New(AtExif(Stream), FileName, "EXIF")
        End Sub

        ''' <summary>
        ''' Stellt den Strom auf den TIFF-Kopf des Exif-Segments (APP1 "Exif\0\0") vor den Bilddaten.
        ''' </summary>
        Private Shared Function AtExif(ByVal Stream As Stream) As Stream
            Dim pos As Long = 2
            Dim m(3) As Byte
            Stream.Position = 0
            If Stream.Read(m, 0, 2) < 2 OrElse m(0) <> &HFF OrElse m(1) <> &HD8 Then Throw New InvalidDataException("No JPEG")
            While pos + 4 <= Stream.Length
                Stream.Position = pos
                If Stream.Read(m, 0, 4) < 4 OrElse m(0) <> &HFF OrElse m(1) = &HDA OrElse m(1) = &HD9 Then Exit While
                Dim length As Integer = (CInt(m(2)) << 8) Or m(3)
                If m(1) = &HE1 AndAlso length > 8 Then
                    Dim id(5) As Byte
                    Stream.Read(id, 0, 6)
                    If id(0) = &H45 AndAlso id(1) = &H78 AndAlso id(2) = &H69 AndAlso id(3) = &H66 AndAlso id(4) = 0 Then
                        Stream.Position = pos + 10
                        Return Stream
                    End If
                End If
                pos += 2 + length
            End While
            Throw New InvalidDataException("No Exif")
        End Function

        ''' <summary>
        ''' Das Bild (aus dem ganzen Strom).
        ''' </summary>
        Public ReadOnly Property Picture As Bitmap
            Get
                If _Picture Is Nothing Then
                    _Stream.Position = 0
                    Using i As Image = Image.FromStream(_Stream)
                        _Picture = New Bitmap(i)
                    End Using
                End If
                Return _Picture
            End Get
        End Property

        ''' <summary>
        ''' Die Miniatur des Exif (IFD1: JPEGInterchangeFormat/-Length); Nothing, wenn es keine gibt.
        ''' </summary>
        Public Function Thumbnail() As Bitmap
            Dim ifd As FastIFD = Page(1)
            If ifd Is Nothing OrElse Not ifd.TagExists(ExifTag.JPEGInterchangeFormat) OrElse Not ifd.TagExists(ExifTag.JPEGInterchangeFormatLength) Then Return Nothing
            Try
                Dim data As Byte() = ReadBytes(CLng(ifd.Value(ExifTag.JPEGInterchangeFormat)), CInt(ifd.Value(ExifTag.JPEGInterchangeFormatLength)))
                Using ms As New MemoryStream(data)
                    Using i As Image = Image.FromStream(ms)
                        Return New Bitmap(i)
                    End Using
                End Using
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

    End Class

    Partial Public Class FastIFD
        ''' <summary>
        ''' Das nächste Verzeichnis der Kette (IFD1 nach IFD0); Nothing am Ende.
        ''' </summary>
        Public ReadOnly Property Child As FastIFD
            Get
                If _NextOffset = 0 Then Return Nothing
                Return New FastIFD(_Root, _NextOffset)
            End Get
        End Property
    End Class

End Namespace
