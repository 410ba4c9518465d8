' Small replacement for the ZLibNet library (not served by any package source here): the zlib stream (RFC 1950:
' header, deflate data, Adler-32) that the PNG code uses for its compressed chunks, handing the deflate work on to
' System.IO.Compression.DeflateStream. Only the members the program calls.
Imports System.IO
Imports System.IO.Compression

Namespace ZLibNet

    Public Enum CompressionMode
        Compress = 0
        Decompress = 1
    End Enum

    Public Enum CompressionLevel
        Level0 = 0
        Level1 = 1
        Level2 = 2
        Level3 = 3
        Level4 = 4
        Level5 = 5
        Level6 = 6
        Level7 = 7
        Level8 = 8
        Level9 = 9
        [Default] = -1
    End Enum

    Public Class ZLibException
        Inherits Exception
        Public Sub New(ByVal Message As String, Optional ByVal Inner As Exception = Nothing)
            MyBase.New(Message, Inner)
        End Sub
    End Class

    Public Class ZLibStream
        Inherits Stream

        Private ReadOnly _Base As Stream
        Private ReadOnly _Mode As CompressionMode
        Private _Deflate As DeflateStream
        Private _A As UInteger = 1, _B As UInteger = 0
        Private _Closed As Boolean

        Public Sub New(ByVal BaseStream As Stream, ByVal Mode As CompressionMode)
            Me.New(BaseStream, Mode, CompressionLevel.Default)
        End Sub

        Public Sub New(ByVal BaseStream As Stream, ByVal Mode As CompressionMode, ByVal Level As CompressionLevel)
            _Base = BaseStream
            _Mode = Mode
            If Mode = CompressionMode.Decompress Then
                Dim cmf As Integer = _Base.ReadByte(), flg As Integer = _Base.ReadByte()
                ' Only the two header bytes are checked. The Adler-32 trailer after the deflate
                ' data is never read or compared, whereas zlib reports a checksum mismatch as a
                ' data error.
                If cmf < 0 OrElse flg < 0 OrElse (cmf And &HF) <> 8 OrElse ((cmf << 8) + flg) Mod 31 <> 0 Then
                    Throw New ZLibException("No zlib stream header.")
                End If
                _Deflate = New DeflateStream(_Base, IO.Compression.CompressionMode.Decompress, True)
            Else
                Dim netLevel As IO.Compression.CompressionLevel
                ' DeflateStream offers only a few settings. Levels 4 to 9 and Default all become
                ' Optimal, so unlike zlib's ten levels, most of these give the same output.
                Select Case Level
                    Case CompressionLevel.Level0 : netLevel = IO.Compression.CompressionLevel.NoCompression
                    Case CompressionLevel.Level1, CompressionLevel.Level2, CompressionLevel.Level3 : netLevel = IO.Compression.CompressionLevel.Fastest
                    Case Else : netLevel = IO.Compression.CompressionLevel.Optimal
                End Select
                _Base.WriteByte(&H78)
                _Base.WriteByte(If(Level = CompressionLevel.Level0, CByte(&H1), CByte(&H9C)))
                _Deflate = New DeflateStream(_Base, netLevel, True)
            End If
        End Sub

        Public Overrides Function Read(ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer) As Integer
            Try
                Return _Deflate.Read(buffer, offset, count)
            Catch ex As InvalidDataException
                Throw New ZLibException(ex.Message, ex)
            End Try
        End Function

        Public Overrides Sub Write(ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer)
            For i As Integer = offset To offset + count - 1
                _A = (_A + buffer(i)) Mod 65521UI
                _B = (_B + _A) Mod 65521UI
            Next
            _Deflate.Write(buffer, offset, count)
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso Not _Closed Then
                _Closed = True
                _Deflate.Dispose()
                If _Mode = CompressionMode.Compress Then
                    Dim adler As UInteger = (_B << 16) Or _A
                    _Base.WriteByte(CByte(adler >> 24)) : _Base.WriteByte(CByte((adler >> 16) And &HFF))
                    _Base.WriteByte(CByte((adler >> 8) And &HFF)) : _Base.WriteByte(CByte(adler And &HFF))
                    _Base.Flush()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        Public Overrides ReadOnly Property CanRead As Boolean
            Get
                Return _Mode = CompressionMode.Decompress
            End Get
        End Property
        Public Overrides ReadOnly Property CanWrite As Boolean
            Get
                Return _Mode = CompressionMode.Compress
            End Get
        End Property
        Public Overrides ReadOnly Property CanSeek As Boolean
            Get
                Return False
            End Get
        End Property
        Public Overrides Sub Flush()
            _Deflate.Flush()
        End Sub
        Public Overrides ReadOnly Property Length As Long
            Get
                Throw New NotSupportedException()
            End Get
        End Property
        Public Overrides Property Position As Long
            Get
                Throw New NotSupportedException()
            End Get
            Set(ByVal value As Long)
                Throw New NotSupportedException()
            End Set
        End Property
        Public Overrides Function Seek(ByVal offset As Long, ByVal origin As SeekOrigin) As Long
            Throw New NotSupportedException()
        End Function
        Public Overrides Sub SetLength(ByVal value As Long)
            Throw New NotSupportedException()
        End Sub
    End Class

End Namespace
