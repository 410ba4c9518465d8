Namespace RenraRia.Picture
    Partial Public Class PNG

        ''' <summary>Byte order of PNG data (network order, big-endian).</summary>
        Protected Const LoHi As String = "MM"
        ''' <summary>Name of a PNG data stream and its MIME type.</summary>
        Protected Const PNGLow As String = "PNG"
        Protected Const SJPGC As String = "image/png"

        ''' <summary>
        ''' Where PNG keeps Exif and IPTC data that XMP does not take.
        ''' </summary>
        Public NotInheritable Class PNGSettings
            Public Enum PNGSettingsCompatibility
                ''' <summary>In private chunks (exIf, and one for IPTC).</summary>
                IxteRio = 0
                ''' <summary>In compressed text chunks ("Raw profile type ..."), as ExifTool writes them.</summary>
                ExifTool = 1
            End Enum

            Public Shared Property PNGPrivateDataCompatibility As PNGSettingsCompatibility = PNGSettingsCompatibility.IxteRio

            Private Sub New()
            End Sub
        End Class

        ''' <summary>
        ''' Finds the chunks of the given names.
        ''' </summary>
        Private Class ChunkNameFilter
            Private ReadOnly _Names As String()
            Public Sub New(ByVal Names As String())
                _Names = Names
            End Sub
            Public Function Compare(ByVal Item As Chunk) As Boolean
                Return Array.IndexOf(_Names, Item.Name) >= 0
            End Function
        End Class

        Partial Public Class Chunk
            ''' <summary>
            ''' The table of the chunks' CRC-32 (polynomial EDB88320, as the PNG specification gives it).
            ''' </summary>
            Private Shared Function CreateCRCTable() As UInteger()
                Dim t(255) As UInteger
                For n As UInteger = 0 To 255
                    Dim c As UInteger = n
                    For k As Integer = 0 To 7
                        If (c And 1UI) <> 0 Then c = &HEDB88320UI Xor (c >> 1) Else c >>= 1
                    Next
                    t(CInt(n)) = c
                Next
                Return t
            End Function
        End Class

        Partial Public Class ChunkTime
            ''' <summary>Reads a tIME chunk: year (2 bytes, big-endian), month, day, hour, minute, second.</summary>
            Public Sub New(ByVal Data As Binary)
                If Data Is Nothing OrElse Data.Count < 7 Then Exit Sub
                Dim b() As Byte = Data.getByteArray(0, 7)
                Try
                    _Time = New Date((CInt(b(0)) << 8) Or b(1), b(2), b(3), b(4), b(5), b(6))
                Catch ex As ArgumentOutOfRangeException
                End Try
            End Sub
        End Class

        Partial Public Class ChunkHeader
            ''' <summary>Byte order of the data of a chunk (big-endian).</summary>
            Public Const ChunkOrderStatusIncorrect As String = "MM"
        End Class

    End Class
End Namespace
