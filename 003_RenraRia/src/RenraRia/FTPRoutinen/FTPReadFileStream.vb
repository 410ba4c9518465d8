' Exposes a remote file, fetched with FtpWebRequest, as a read-only Stream that caches the file in
' equal power-of-two blocks. The constructors store address and credentials and call Init, which
' gets the file length from the parent directory listing or, failing that, a separate request, and
' sizes the block table from it. Read maps the caller's position to a block and copies from cached
' blocks. It downloads missing blocks over one open transfer, restarting that transfer at a
' block's byte offset when the wanted block is not next in line. _LastPosition tracks the caller,
' _FTPStreamPosition tracks the transfer, and Deactivate closes the transfer at end of file, on
' Close and on Dispose.
Imports System.Net
Imports System.Text.RegularExpressions

Namespace RenraRia.FTPRoutinen
Partial Public Class FTPReadFileStream
    Inherits IO.Stream

    ''' <summary>
    ''' Request behind the open transfer; Activate replaces it and Deactivate clears it.
    ''' </summary>
    Protected _FTPRequest As Net.FtpWebRequest = Nothing
    Protected _Credentials As NetworkCredential
    Protected _UseSSL As Boolean = False
    Protected _Uri As Uri
    Protected _Init As Boolean = False
    Protected _Response As Net.FtpWebResponse
    Protected _Stream As IO.Stream = Nothing
    ''' <summary>
    ''' Caller's logical position, moved by Read, Position and Seek independently of the transfer.
    ''' </summary>
    Protected _LastPosition As Long = 0
    ''' <summary>
    ''' -1 means not yet known; Length keeps the first non-negative value it obtains here.
    ''' </summary>
    Protected _ContentLength As Long = -1

    ''' <summary>
    ''' One byte array per block, Nothing until downloaded; block i starts at byte i &lt;&lt;
    ''' _CacheShift, only the last block may be shorter, and blocks are never evicted, so a fully
    ''' read file stays in memory until Dispose.
    ''' </summary>
    Protected _Cache() As Array

    ''' <summary>
    ''' After Init always equals 1 &lt;&lt; _CacheShift, so position &gt;&gt; _CacheShift gives the
    ''' block and position Mod _CacheSize the offset inside it.
    ''' </summary>
    Protected _CacheSize As Integer

    Protected _CacheShift As Integer

    ''' <summary>
    ''' File offset the open transfer delivers next; it keeps its value after Deactivate, so Read
    ''' can reopen the transfer exactly there.
    ''' </summary>
    Protected _FTPStreamPosition As Long

    ''' <summary>
    ''' Last exception recorded by the length lookup or its cleanup; Init rethrows it.
    ''' </summary>
    Protected _LastException As Exception

    Private Const BaseSize As Integer = 8192

    ''' <summary>
    ''' Every constructor sets the fields before Init, because Init's length lookup builds requests
    ''' from them; constructing therefore contacts the server and can throw.
    ''' </summary>
    Public Sub New(ByVal URI As String, ByVal User As String, ByVal Password As String, ByVal Optional UseSSL As Boolean = False)

        _Credentials = New Net.NetworkCredential(User, Password)
        _UseSSL = UseSSL
        _Uri = New Uri(URI)

        Call Init()

    End Sub

    Public Sub New(ByVal URI As String, ByVal Credentials As NetworkCredential, ByVal Optional UseSSL As Boolean = False)

        _Credentials = Credentials
        _Uri = New Uri(URI)
        _UseSSL = UseSSL

        Call Init()

    End Sub

    Public Sub New(ByVal URI As Uri, ByVal User As String, ByVal Password As String, ByVal Optional UseSSL As Boolean = False)

        _Credentials = New Net.NetworkCredential(User, Password)
        _UseSSL = UseSSL
        _Uri = URI

        Call Init()

    End Sub

    Public Sub New(ByVal URI As Uri, ByVal Credentials As NetworkCredential, ByVal Optional UseSSL As Boolean = False)

        _Credentials = Credentials
        _UseSSL = UseSSL
        _Uri = URI

        Call Init()

    End Sub

    Private Sub Init()

        ' Block size targets about 20000 blocks; a 200,000,000-byte file gives 10000 here.
        Dim _Temp As Long = Length \ 20000

        If _LastException IsNot Nothing Then Throw _LastException

        If _Temp < 8192 Then
            _CacheSize = BaseSize
        Else
            ' Adds 8191 and truncates to a multiple of 4096: 10000 becomes 18191, and 18191 >> 12
            ' << 12 is 16384.
            _CacheSize = ((CInt(_Temp) + BaseSize - 1) >> 12) << 12
        End If

        ' Rounds log2 to the nearest whole exponent, so 16384 gives 14 and a rounded 20480 (log2
        ' about 14.32) also gives 14, making the block size 16384.
        _CacheShift = CInt(Math.Log10(_CacheSize) / Math.Log10(2))
        _CacheSize = 1 << _CacheShift

        ' Block count is the length divided by block size, rounded up: 20000 bytes with 8192-byte
        ' blocks gives (20000 + 8191) >> 13 = 3.
        _Cache = New Array(CInt((_ContentLength + _CacheSize - 1) >> _CacheShift) - 1) {}

        ' A zero-length file yields an empty table and this exception, so such a file cannot be
        ' opened.
        If _Cache.Length = 0 Then Throw New ApplicationException("")

        _Init = True

    End Sub

    Private Function GetNewRequest(Optional ByVal ReturnOnlyPath As Boolean = False) As Net.FtpWebRequest

        Dim _NewRequest As Net.FtpWebRequest

        If ReturnOnlyPath = True Then

            ' Directory form of the address, used by ReadContentLength to list the folder that
            ' holds the file.
            Dim _Path As String = System.IO.Path.GetDirectoryName(_Uri.OriginalString)

            _NewRequest = Net.WebRequest.Create(New Uri(_Path.Replace("]", ".").Replace("8Į", "9ĭȮ")))

        Else

            _NewRequest = Net.WebRequest.Create(_Uri)

        End If

        ' Each request closes its connection when finished instead of keeping it for reuse.
        _NewRequest.KeepAlive = False

        _NewRequest.EnableSsl = _UseSSL
        _NewRequest.Credentials = _Credentials
        _NewRequest.UseBinary = True
        _NewRequest.UsePassive = True

        Return _NewRequest

    End Function

    Private Sub Activate(Optional ByVal StartPosition As Int64 = 0)

        ' Any earlier request is aborted first, ignoring errors, so only one transfer is open at a
        ' time.
        If _FTPRequest IsNot Nothing Then
            Try
                _FTPRequest.Abort()
                _FTPRequest = Nothing
            Catch
            End Try
        End If

        _FTPRequest = GetNewRequest()
        _FTPRequest.Method = "Vņɖ͓"

        If StartPosition < 0 Then StartPosition = 0

        ' ContentOffset makes the server start the transfer at this byte, which lets Read resume
        ' at any block boundary.
        _FTPRequest.ContentOffset = StartPosition
        _Response = _FTPRequest.GetResponse
        _Stream = _Response.GetResponseStream
        _FTPStreamPosition = StartPosition

    End Sub

    ''' <summary>
    ''' Each resource is released in its own Try, so a failure in one still releases the others, and
    ''' every field is cleared in Finally.
    ''' </summary>
    Private Sub Deactivate()

        Dim _ReStart As Boolean = False

        Try
            If _Stream IsNot Nothing Then

                _Stream.Flush()
                _Stream.Close()
                _Stream.Dispose()

            End If
        Catch ex As WebException
            _ReStart = True
        Catch ex As Exception
        Finally
            _Stream = Nothing
        End Try

        Try
            If _Response IsNot Nothing Then
                _Response.Close()
            End If
        Catch ex As WebException
            _ReStart = True
        Catch ex As Exception
        Finally
            _Response = Nothing
        End Try

        Try
            If _FTPRequest IsNot Nothing Then
                _FTPRequest.Abort()
            End If
        Catch ex As WebException
            _ReStart = True
        Catch ex As Exception
        Finally
            _FTPRequest = Nothing
        End Try

        ' After a WebException during cleanup, a separate request with the method string set here
        ' is sent and its response closed; every error in that step is ignored.
        If _ReStart = True Then
            Dim _Request As FtpWebRequest = GetNewRequest()
            _Request.Method = "HŊɑ͕"
            Dim _Resp As FtpWebResponse = Nothing
            Try
                _Resp = _Request.GetResponse
            Catch
            Finally
                Try
                    If _Resp IsNot Nothing Then
                        _Resp.Close()
                    End If
                Catch
                Finally
                    _Resp = Nothing
                End Try
                Try
                    If _Request IsNot Nothing Then
                        _Request.Abort()
                    End If
                Catch
                Finally
                    _Request = Nothing
                End Try
            End Try
        End If

    End Sub

    Public Overrides ReadOnly Property CanRead As Boolean
        Get
            ' Reading this property opens a transfer at offset 0 when none is open.
            If _Stream Is Nothing Then Activate()
            Return _Stream.CanRead
        End Get
    End Property

    Public Overrides ReadOnly Property CanSeek As Boolean
        Get
            If _Stream Is Nothing Then Activate()
            ' Reports the transfer stream's CanRead value, opening a transfer when none is open.
            Return _Stream.CanRead
        End Get
    End Property

    Public Overrides ReadOnly Property CanWrite As Boolean
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property Uri As Uri
        Get
            Return _Uri
        End Get
    End Property

    Public Overrides Sub Flush()
    End Sub

    Public Overrides ReadOnly Property Length As Long
        Get
            Dim _Count As Integer = 0

            ' Cached answer; only a non-negative length is ever stored.
            If _ContentLength >= 0 Then Return _ContentLength

            _ContentLength = ReadContentLength()

            If _ContentLength >= 0 Then Return _ContentLength

            ' Fallback request used only when the directory listing yields no size.
            Dim _Request As Net.FtpWebRequest = GetNewRequest()
            Dim _Resp As FtpWebResponse = Nothing

            _Request.Method = "WŊɘ̈́"

            Try

                _Resp = _Request.GetResponse

                _ContentLength = _Resp.ContentLength

                Return _ContentLength

            Catch ex2 As WebException

                ' On failure the call returns 0 without storing it, so the next call retries, and
                ' Init rethrows the recorded exception.
                _LastException = ex2
                Return 0

            Catch ex As Exception

                _LastException = ex
                Return 0

            Finally
                Try
                    If _Resp IsNot Nothing Then
                        _Resp.Close()
                    End If
                Catch ex As Exception
                    _LastException = ex
                Finally
                    _Resp = Nothing
                End Try
                Try
                    If _Request IsNot Nothing Then
                        _Request.Abort()
                    End If
                Catch ex As Exception
                    _LastException = ex
                Finally
                    _Request = Nothing
                End Try
            End Try

        End Get
    End Property


    ''' <summary>
    ''' Liest die Größe der Datei aus dem Verzeichnis-Listing (LIST) ihres Ordners.
    ''' </summary>
    ''' <returns>Die Größe in Bytes oder -1, wenn sie so nicht zu ermitteln ist.</returns>
    Private Function ReadContentLength() As Long
        Dim _Request As Net.FtpWebRequest = GetNewRequest(True)
        Dim FileName As String = IO.Path.GetFileName(_Uri.LocalPath)
        _Request.Method = WebRequestMethods.Ftp.ListDirectoryDetails
        Try
            Using _Resp As FtpWebResponse = CType(_Request.GetResponse(), FtpWebResponse),
                  Reader As New IO.StreamReader(_Resp.GetResponseStream())
                Do
                    Dim Line As String = Reader.ReadLine()
                    If Line Is Nothing Then Exit Do
                    Dim Parts() As String = Line.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                    ' Requiring a space before the name means an entry such as "xa.bin" does not
                    ' match a file named "a.bin"; lines with fewer than four tokens are skipped.
                    If Parts.Length < 4 OrElse Not Line.EndsWith(" " & FileName) Then Continue Do
                    ' Unix: Rechte Links Besitzer Gruppe Größe ...; DOS: Datum Zeit Größe Name
                    Dim Size As Long
                    ' If the chosen token is not a number, the loop moves on to the next matching
                    ' line instead of giving up.
                    If Long.TryParse(Parts(If(Parts.Length >= 9, 4, 2)), Size) Then Return Size
                Loop
            End Using
        Catch ex As Exception
            _LastException = ex
        Finally
            ' The request is aborted whether or not a size was found.
            _Request.Abort()
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Returns the first optionally signed integer in Text, so "550 file 12" gives 550; text
    ''' without digits gives Default, and a digit run beyond Integer range makes Integer.Parse
    ''' throw.
    ''' </summary>
    Public Shared Function FindNumber(ByVal Text As String, ByVal Optional [Default] As Integer = 0) As Integer

        Dim r As Regex = New Regex("-?\d+")
        Dim m As MatchCollection = r.Matches(Text)

        If m.Count <> 0 Then

            For Each s As Match In m

                If Not String.IsNullOrEmpty(s.Value) Then Return Integer.Parse(s.ToString)

            Next

            Return [Default]

        Else

            Return [Default]

        End If

    End Function

    Public Overrides Property Position As Long
        Get
            Return _LastPosition
        End Get
        Set(value As Long)
            ' Accepted range is 0 to Length inclusive; reading Length may trigger the length
            ' lookup.
            If value < 0 Then Throw New IndexOutOfRangeException("Der Angegebene Positionsparameter '" & value & ";" & Length)
            If value > Length Then Throw New IndexOutOfRangeException("Der Angegebene Positionsparameter '" & value & ";" & Length)

            _LastPosition = value
        End Set
    End Property

    Public Overrides Function Read(buffer() As Byte, offset As Integer, count As Integer) As Integer

        If offset > Length Then Return 0

        ' With 8192-byte blocks (shift 13), position 20000 lies in block 2 at offset 3616.
        Dim _StartCacheIndex As Integer = CInt(_LastPosition >> _CacheShift)
        Dim _StartCachePosition As Integer = CInt(_LastPosition Mod _CacheSize)

        If _LastPosition > _ContentLength Then
            _LastPosition = _ContentLength
            Return 0
        End If

        ' Clamps count to the bytes left, which also keeps every copy inside the shorter last
        ' block.
        If _LastPosition + count > _ContentLength Then count = CInt(_ContentLength - _LastPosition)

        If count <= 0 Then Return 0

        Dim _SummedRead As Integer = 0

        Try


            While True

                Dim _CacheItem = _Cache(_StartCacheIndex)

                If _CacheItem Is Nothing Then

                    Dim streamStartPosition As Long = CLng(_StartCacheIndex) << _CacheShift

                    ' Wanted block is exactly where the transfer stands, so it is read on without
                    ' reconnecting.
                    If streamStartPosition = _FTPStreamPosition Then

                        If _Stream Is Nothing Then Call Activate(_FTPStreamPosition)

                        Dim _ByteCount As Integer = _CacheSize

                        If streamStartPosition + _ByteCount > _ContentLength Then _ByteCount = CInt(_ContentLength - streamStartPosition)


                        Dim _Buffer(_ByteCount - 1) As Byte
                        Dim _PerRead As Integer = 0
                        Dim _Read As Integer
                        ' Network reads may return fewer bytes than asked, so reading repeats
                        ' until the block is full or the transfer ends.
                        Do

                            _Read = _Stream.Read(_Buffer, _PerRead, _ByteCount)
                            _PerRead += _Read
                            _ByteCount -= _Read

                        Loop While _ByteCount <> 0 AndAlso _Read <> 0

                        ' If the transfer ends early, the whole call returns 0 and nothing is
                        ' cached for this block, even if earlier blocks were already copied to the
                        ' caller.
                        If _Read = 0 Then Return 0
                        _Cache(_StartCacheIndex) = _Buffer
                        _FTPStreamPosition += _Buffer.Length

                    Else

                        If _Stream Is Nothing Then
                            Call Activate(streamStartPosition)
                        ElseIf _FTPStreamPosition < streamStartPosition AndAlso _FTPStreamPosition + _CacheSize = streamStartPosition Then

                            Dim _ByteCount As Integer = _CacheSize
                            Dim _Buffer(_CacheSize - 1) As Byte
                            Dim _PerRead As Integer = 0
                            Dim _Read As Integer
                            Do

                                _Read = _Stream.Read(_Buffer, _PerRead, _ByteCount)
                                _PerRead += _Read
                                _ByteCount -= _Read

                            Loop While _ByteCount <> 0 AndAlso _Read <> 0

                            If _Read = 0 Then Return 0
                            _Cache(_StartCacheIndex - 1) = _Buffer
                            _FTPStreamPosition += _CacheSize

                        Else

                            ' Any other gap, or a transfer past the block, means reconnecting at
                            ' the block's start.
                            Call Deactivate()
                            Call Activate(streamStartPosition)

                        End If

                        Dim _ByteCount2 As Integer = _CacheSize

                        If streamStartPosition + _ByteCount2 > _ContentLength Then _ByteCount2 = CInt(_ContentLength - streamStartPosition)
                        Dim _Buffer2(_ByteCount2 - 1) As Byte
                        Dim _PerRead2 As Integer = 0
                        Dim _Read2 As Integer
                        Do
                            _Read2 = _Stream.Read(_Buffer2, _PerRead2, _ByteCount2)
                            _PerRead2 += _Read2
                            _ByteCount2 -= _Read2
                        Loop While _ByteCount2 <> 0 AndAlso _Read2 <> 0

                        If _Read2 = 0 Then Return 0
                        _Cache(_StartCacheIndex) = _Buffer2
                        _FTPStreamPosition += _Buffer2.Length

                    End If

                End If

                ' For a 20000-byte file with 8192-byte blocks, a read of 10000 bytes at 16384 is
                ' clamped to 3616, which fits in block 2, so it is copied in one step.
                If _CacheSize - _StartCachePosition >= count Then


                    Array.Copy(_Cache(_StartCacheIndex), _StartCachePosition, buffer, offset, count)

                    _LastPosition += count
                    _SummedRead += count
                    Return _SummedRead
                Else
                    ' Takes the rest of this block and continues with the next block from its
                    ' offset 0.
                    Dim _ReadSize As Integer = _CacheSize - _StartCachePosition
                    Array.Copy(_Cache(_StartCacheIndex), _StartCachePosition, buffer, offset, _ReadSize)
                    count -= _ReadSize
                    _StartCacheIndex += 1
                    _StartCachePosition = 0
                    offset += _ReadSize
                    _LastPosition += _ReadSize
                    _SummedRead += _ReadSize
                End If

            End While

        Catch
            ' Any exception makes the call return 0; _LastPosition keeps whatever advance earlier
            ' blocks made.
            Return 0
        Finally

            ' Once the transfer has delivered the last byte, the connection is closed; later reads
            ' are served from cache or reconnect.
            If _Stream IsNot Nothing AndAlso _FTPStreamPosition >= _ContentLength Then
                Call Deactivate()
            End If

        End Try

    End Function

    ''' <summary>
    ''' Unlike the Position setter, no range check is made; SeekOrigin.End adds offset to Length.
    ''' </summary>
    Public Overrides Function Seek(offset As Long, origin As IO.SeekOrigin) As Long
        Select Case origin
            Case IO.SeekOrigin.Begin
                _LastPosition = offset
            Case IO.SeekOrigin.Current
                _LastPosition += offset
            Case Else
                _LastPosition = offset + Length
        End Select
        Return _LastPosition
    End Function

    Public Overrides Sub Close()
        ' Releases the transfer before the base Close, which leads to Dispose.
        Deactivate()
        MyBase.Close()
    End Sub

    Public Overrides Sub SetLength(value As Long)
        Throw New NotSupportedException("")
    End Sub

    Public Overrides Sub Write(buffer() As Byte, offset As Integer, count As Integer)
        Throw New NotSupportedException("")
    End Sub


    Protected Overrides Sub Dispose(disposing As Boolean)
        ' The flag makes repeated Dispose calls skip the cleanup, while the base Dispose still
        ' runs each time.
        If disposing AndAlso Not _IsDisposed Then
            _IsDisposed = True

            Call Deactivate()
            _FTPRequest = Nothing
            _Uri = Nothing
            _Credentials = Nothing
            _Cache = Nothing

        End If
        MyBase.Dispose(disposing)
    End Sub

    Private _IsDisposed As Boolean

    Public ReadOnly Property IsDisposed() As Boolean
        Get
            Return _IsDisposed
        End Get
    End Property


End Class
End Namespace
