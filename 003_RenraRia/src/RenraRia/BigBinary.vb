' Wraps a growable byte buffer, held in a ByteArray, as a Binary: it fills it from a byte array,
' another Binary, a string, a stream or a preset size, then reads and writes bytes, numbers,
' strings and sub-ranges either at a given offset or at the shared position cursor
' mv_PositionCursor. Every multi-byte number passes through _Convert, the typed view that
' ByteArray.Convert returns, so byte order ("II" or "MM") is applied in one place. Any step that
' replaces or resizes _Array must fetch a fresh _Convert before typed access is used again. Text
' goes through _TextConvert, the encoding chosen by the CharSet setter. Out-of-range requests are
' reported through [Error].Raise, and the code then falls back to an empty or zero result and
' often moves the cursor to the end.
Imports RenraRia
Imports RenraRia.IXTERIO_ERROR
Imports RenraRia.BinaryHelper

Namespace RenraRia

''' <summary>
''' A Binary whose bytes live in a ByteArray rather than in the base class storage. Offsets and
''' lengths are Integer, so contents are limited to Int32.MaxValue bytes. Disposing it releases the
''' ByteArray.
''' </summary>
Public Class BigBinary
    Inherits Binary
    Implements IDisposable

    ''' <summary>
    ''' Backing store for every byte of this instance. It is Nothing only when a byte-array or
    ''' Binary constructor got Nothing.
    ''' </summary>
    Protected _Array As ByteArray
    ''' <summary>
    ''' Typed reader and writer over _Array that carries the current byte order. Resize, Add, insert
    ''' and ByteOrder all re-fetch it from _Array.Convert after changing the array.
    ''' </summary>
    Protected _Convert As ByteArray.ConvertEx
    ''' <summary>
    ''' Source type passed to the ByteArray constructors so that every backing array created for
    ''' this instance is built the same way.
    ''' </summary>
    Protected _SourceType As ByteArray.SourceType

#Region "Constructors"

    '"Public Sub New" Subprozedure zum Initialisieren einer Instanzvariable
    Public Sub New(ByVal Buffer() As Byte, _
            Optional ByVal bytOrder As String = Nothing, _
            Optional ByVal Name As String = "", _
            Optional ByVal BinaryCharSet As BinaryCharSet = BinaryCharSet.Default, _
            Optional ByVal CodePageNumber As Integer = -1, _
            Optional ByVal SourceType As ByteArray.SourceType = ByteArray.SourceType.Automatic)
        ' The base is built empty so that this class owns the storage and only the fields set
        ' below carry the content of Buffer.
        MyBase.New(Nothing, Nothing, "")
        Me._SourceType = SourceType

        ' A Nothing buffer leaves _Array, _Convert and the name unset, so most later calls on such
        ' an instance will fail.
        If Buffer Is Nothing Then Return

        ' The new array always starts in "II" order. When a byte order is given, the ByteOrder
        ' setter switches it and creates _Convert. Otherwise the array's default converter is
        ' taken directly.
        Me._Array = New ByteArray(Buffer.Length, ByteArray.eByteOrder.II, SourceType)
        If String.IsNullOrEmpty(bytOrder) = True Then
            Me._Convert = Me._Array.Convert
        Else
            Me.ByteOrder = bytOrder
        End If

        Me._Array.CopyFrom(0, Buffer)
        Me._Name = Name
        ' Builds the label used as the source in error reports. For example, Name "hdr" gives
        ' "BigBinary(hdr)" when the instance is of this class itself.
        Me._ObjectName = Me.GetType().Name & "(" & Me._Name & ")"
        ' CodePage only takes effect when a number of zero or more is given, through the
        ' CodePageNumber property. With the default -1, neither CodePageNumber nor CharSet is
        ' assigned here. Every other choice goes straight to the CharSet setter.
        Select Case BinaryCharSet
            Case BinaryCharSet.CodePage
                If CodePageNumber > -1 Then
                    Me.CodePageNumber = CodePageNumber
                End If
            Case Else
                Me.CharSet = BinaryCharSet
        End Select
    End Sub

    Public Sub New(ByVal Buffer As Binary, _
            Optional ByVal bytOrder As String = Nothing, _
            Optional ByVal Name As String = "", _
            Optional ByVal BinaryCharSet As BinaryCharSet = BinaryCharSet.Default, _
            Optional ByVal CodePageNumber As Integer = -1, _
            Optional ByVal SourceType As ByteArray.SourceType = ByteArray.SourceType.Automatic)
        ' Copies another Binary in chunks of at most 64 KiB, so that a large source is never
        ' duplicated in one temporary array.
        MyBase.New(Nothing, Nothing, "")
        Me._SourceType = SourceType

        If Buffer Is Nothing Then Return

        ' The source length is read once and sizes the new array. The loop below copies exactly
        ' this many bytes.
        Dim Count As Integer = Buffer.Count
        Me._Array = New ByteArray(Count, ByteArray.eByteOrder.II, SourceType)
        If String.IsNullOrEmpty(bytOrder) = True Then
            Me._Convert = Me._Array.Convert
        Else
            Me.ByteOrder = bytOrder
        End If
        ' For a zero-length source this declares an empty array, and the loop below does not run.
        Dim WriteBuffer(System.Math.Min(Count, (64 * 1024)) - 1) As Byte
        Dim Length As Integer = WriteBuffer.Length
        Dim goCursor As Integer = 0
        Dim toCursor As Integer = Count
        ' Trace for Count 150000 with a 65536-byte buffer: it copies 0-65535, then 65536-131071,
        ' then shrinks Length to 18928 for the tail. After that goCursor is 150000 and toCursor is
        ' 0, so the loop ends. WriteToByteArray fills WriteBuffer from the source and CopyFrom
        ' places it at goCursor.
        While goCursor < Count OrElse toCursor > 0
            Buffer.WriteToByteArray(WriteBuffer, 0, goCursor, Length)
            Me._Array.CopyFrom(goCursor, WriteBuffer, 0, Length)
            goCursor += Length
            toCursor -= Length
            If toCursor < 0 Then toCursor = 0
            If toCursor < Length Then Length = toCursor
        End While
        WriteBuffer = Nothing
        Me._Name = Name
        Me._ObjectName = Me.GetType().Name & "(" & Me._Name & ")"
        Select Case BinaryCharSet
            Case BinaryCharSet.CodePage
                If CodePageNumber > -1 Then
                    Me.CodePageNumber = CodePageNumber
                End If
            Case Else
                Me.CharSet = BinaryCharSet
        End Select
    End Sub

    'Instanziieren der Instanzvariable mit der eingegebenen Zeichenfolge
    Public Sub New(ByVal Text As String, _
            Optional ByVal bytOrder As String = Nothing, _
            Optional ByVal Name As String = "", _
            Optional ByVal BinaryCharSet As BinaryCharSet = BinaryCharSet.Default, _
            Optional ByVal CodePageNumber As Integer = -1, _
            Optional ByVal SourceType As ByteArray.SourceType = ByteArray.SourceType.Automatic)
        ' The character set is applied before the text is encoded, because GetBytes below uses the
        ' _TextConvert that the CharSet setter picks.
        MyBase.New(Nothing, Nothing, "")
        Me._SourceType = SourceType
        Me._Name = Name
        Me._ObjectName = Me.GetType().Name & "(" & Me._Name & ")"
        Select Case BinaryCharSet
            Case BinaryCharSet.CodePage
                If CodePageNumber > -1 Then
                    Me.CodePageNumber = CodePageNumber
                End If
            Case Else
                Me.CharSet = BinaryCharSet
        End Select

        Dim buf() As Byte
        Try
            ' A null or empty string gives a zero-length array. The Return still runs the Finally
            ' block, so _Convert is created in this case too.
            If String.IsNullOrEmpty(Text) = True Then
                Me._Array = New ByteArray(0, ByteArray.eByteOrder.II, Me._SourceType)
                Return
            End If
            ' The byte count depends on the encoding. For example, "ä" is one byte in a
            ' single-byte code page and two bytes in UTF-8.
            buf = Me._TextConvert.GetBytes(Text)
            Me._Array = New ByteArray(buf.Length, ByteArray.eByteOrder.II, Me._SourceType)
            Me._Array.CopyFrom(0, buf)
            buf = Nothing
        Finally
            ' Runs on every exit from the Try, so _Convert always matches the array just built, or
            ' the requested byte order is applied to it.
            If String.IsNullOrEmpty(bytOrder) = True Then
                Me._Convert = Me._Array.Convert
            Else
                Me.ByteOrder = bytOrder
            End If
        End Try
    End Sub

    'Instanziieren der Instanzvariable mit den eingegebenen Stream
    Public Sub New(ByVal Stream As IO.Stream, _
            Optional ByVal bytOrder As String = Nothing, _
            Optional ByVal Name As String = "", _
            Optional ByVal BinaryCharSet As BinaryCharSet = BinaryCharSet.Default, _
            Optional ByVal CodePageNumber As Integer = -1, _
            Optional ByVal SourceType As ByteArray.SourceType = ByteArray.SourceType.Automatic)
        ' Loads a whole stream. Seekable streams are read straight into an array sized from
        ' Stream.Length. Other streams are first collected in a MemoryStream so that their total
        ' size is known.
        MyBase.New(Nothing, Nothing, "")
        Me._SourceType = SourceType
        Me._Name = Name
        Me._ObjectName = Me.GetType().Name & "(" & Me._Name & ")"
        Select Case BinaryCharSet
            Case BinaryCharSet.CodePage
                If CodePageNumber > -1 Then
                    Me.CodePageNumber = CodePageNumber
                End If
            Case Else
                Me.CharSet = BinaryCharSet
        End Select

        ' Chunk size for stream reads, 512 KiB.
        Dim Length As Integer = 524288
        ' An unreadable stream is reported, and the constructor then leaves without creating a
        ' backing array.
        If Stream.CanRead = False Then
            [Error].Raise(-2147221503, "", Me._ObjectName & ".New(STREAM)", Stream.GetType.ToString)
            Return
        End If
        ' -1 marks a stream without seeking, whose length cannot be asked for in advance.
        Dim StreamLength As Long = -1
        If Stream.CanSeek = True Then
            StreamLength = Stream.Length
        End If
        ' Lengths above Int32.MaxValue cannot be held, because ByteArray lengths and cursors here
        ' are Integer.
        If StreamLength > Int32.MaxValue Then
            [Error].Raise(-2147221503, "", Me._ObjectName & ".New(STREAM)", Stream.GetType.ToString)
            Return
        End If

        ' The Select chooses between buffering an unknown-length stream and reading a known length
        ' straight in.
        Select Case StreamLength
            Case Is = -1
                'Kein Seek möglich
                Dim BufStream As New IO.MemoryStream
                Try
                    Dim ReadBuffer((Length) - 1) As Byte
                    Dim iReadCount As Integer = 0
                    Do
                        ' Reads until Stream.Read returns 0, the end-of-stream signal. Writing a
                        ' count of 0 on the final pass adds nothing.
                        iReadCount = Stream.Read(ReadBuffer, 0, Length)
                        BufStream.Write(ReadBuffer, 0, iReadCount)
                    Loop Until iReadCount = 0
                    BufStream.Flush()
                    ' _Convert is normally still Nothing here. If one exists, it is closed before
                    ' it is replaced.
                    If Not Me._Convert Is Nothing Then
                        Me._Convert.Close()
                    End If
                    ' The buffered length is now final and sizes the array exactly. The CInt is
                    ' safe in range only because the data fit in a MemoryStream.
                    Me._Array = New ByteArray(CInt(BufStream.Length), ByteArray.eByteOrder.II, SourceType)
                    If String.IsNullOrEmpty(bytOrder) = True Then
                        Me._Convert = Me._Array.Convert
                    Else
                        Me.ByteOrder = bytOrder
                    End If
                    Dim Cursor As Integer = 0
                    ' Rewinds the buffer so that the second loop copies the collected bytes from
                    ' the start.
                    BufStream.Position = 0
                    Do
                        iReadCount = BufStream.Read(ReadBuffer, 0, Length)
                        Me._Array.CopyFrom(Cursor, ReadBuffer, 0, iReadCount)
                        Cursor += iReadCount
                    Loop Until iReadCount = 0
                    ReadBuffer = Nothing
                    BufStream.Close()
                Finally
                    If Not BufStream Is Nothing Then
                        CType(BufStream, IDisposable).Dispose()
                    End If
                End Try
            Case Else
                'Seek möglich
                If Not Me._Convert Is Nothing Then
                    Me._Convert.Close()
                End If
                ' StreamLength was checked above to be at most Int32.MaxValue, so CInt does not
                ' overflow.
                Me._Array = New ByteArray(CInt(StreamLength), ByteArray.eByteOrder.II, SourceType)
                If String.IsNullOrEmpty(bytOrder) = True Then
                    Me._Convert = Me._Array.Convert
                Else
                    Me.ByteOrder = bytOrder
                End If

                Dim Cursor As Integer = 0
                ' ReadCount holds the bytes still expected. Each read asks for at most min(512
                ' KiB, ReadCount), so it never runs past the array end.
                Dim ReadCount As Long = StreamLength
                Dim ReadBuffer((Length) - 1) As Byte
                Dim iReadCount As Integer = 0
                Try
                    Do
                        'Lesen
                        iReadCount = Stream.Read(ReadBuffer, 0, CInt(System.Math.Min(CLng(Length), ReadCount)))
                        Me._Array.CopyFrom(Cursor, ReadBuffer, 0, iReadCount)
                        Cursor += iReadCount
                        ReadCount -= iReadCount
                        ' A read of 0 bytes means the stream ended early. The rest of the array
                        ' stays as ByteArray created it.
                        If iReadCount = 0 Then Exit Do
                        If ReadCount = 0 Then Exit Do
                    Loop While Cursor < StreamLength
                Catch ex As Exception
                    Debugger.Break()
                End Try
        End Select
    End Sub

    'Initialisieren der Instanzvariable mit einer voreingestellten Größe
    Public Sub New(ByVal Length As Integer, _
                   Optional ByVal bytOrder As String = Nothing, _
                   Optional ByVal Name As String = "", _
                   Optional ByVal BinaryCharSet As BinaryCharSet = BinaryCharSet.Default, _
                   Optional ByVal CodePageNumber As Integer = -1, _
                   Optional ByVal SourceType As ByteArray.SourceType = ByteArray.SourceType.Automatic)
        ' Builds an array of the given byte length with no content copied in. Setting bytes or
        ' values afterwards is up to the caller.
        MyBase.New(Nothing, Nothing, "")
        Me._Name = Name
        Me._SourceType = SourceType
        Me._ObjectName = Me.GetType().Name & "(" & Me._Name & ")"
        Select Case BinaryCharSet
            Case BinaryCharSet.CodePage
                If CodePageNumber > -1 Then
                    Me.CodePageNumber = CodePageNumber
                End If
            Case Else
                Me.CharSet = BinaryCharSet
        End Select

        'Speicherreservierung für Array
        Me._Array = New ByteArray(Length, ByteArray.eByteOrder.II, SourceType)
        ' The byte order is chosen after allocation, because the ByteOrder setter works on the
        ' existing _Array.
        If String.IsNullOrEmpty(bytOrder) = True Then
            Me._Convert = Me._Array.Convert
        Else
            Me.ByteOrder = bytOrder
        End If
    End Sub
#End Region

    ''' <summary>
    ''' The byte order as the text codes "II" or "MM". An "MM" array selects big-endian UTF-16 in
    ''' the CharSet setter, and "II" selects little-endian.
    ''' </summary>
    Public Overrides Property ByteOrder() As String
        'Get-Prozedure der Eigenschaft "ByteOrder"
        Get
            ' Any order value other than II or MM is reported as "II".
            Select Case Me._Convert.ByteOrder
                Case ByteArray.eByteOrder.II : Return "II"
                Case ByteArray.eByteOrder.MM : Return "MM"
                Case Else : Return "II"
            End Select
        End Get
        'Set-Prozedure der Eigenschaft "ByteOrder"
        'Die Byteanordnung ändern und die Daten des Array eventuell umordnen
        Set(ByVal Value As String)
            'Prüfung des eingegebenen Values
            Select Case Value.ToUpper()
                ' An empty string counts as "II". The switch is skipped when the converter already
                ' has that order, so setting the same order twice does no rework.
                Case "II", ""
                    If Me._Convert Is Nothing = False Then
                        ' The old converter is closed before SetByteOrder changes the array and a
                        ' new converter is fetched, so no stale view stays in use.
                        If Me._Convert.ByteOrder = ByteArray.eByteOrder.II Then Return
                        Me._Convert.Close()
                    End If
                    'Byteanordnung in Array ändern
                    Me._Array.SetByteOrder(Value.ToUpper)

                    'Variable Convert belegen
                    Me._Convert = Me._Array.Convert
                    ' With Unicode text, CharSet is re-applied so that the UTF-16 encoding follows
                    ' the new byte order.
                    Select Case Me.mv_Code
                        Case BinaryCharSet.Unicode
                            Me.CharSet = BinaryCharSet.Unicode
                    End Select

                Case "MM"
                    If Me._Convert Is Nothing = False Then
                        If Me._Convert.ByteOrder = ByteArray.eByteOrder.MM Then Return
                        Me._Convert.Close()
                    End If
                    'Byteanordnung in Array ändern
                    Me._Array.SetByteOrder(Value.ToUpper)

                    'Variable Convert belegen
                    Me._Convert = Me._Array.Convert
                    Select Case Me.mv_Code
                        Case BinaryCharSet.Unicode
                            Me.CharSet = BinaryCharSet.Unicode
                    End Select
                ' Only "II", "MM" and "" (in any letter case) are accepted. Any other text is
                ' reported and the order stays unchanged.
                Case Else
                    [Error].Raise(-2147221502, "", Me._ObjectName & ".ByteOrder", Value)
            End Select
        End Set
    End Property


    ''' <summary>
    ''' The text encoding used by all string reads, writes and inserts. The chosen value is kept in
    ''' the base field mv_Code.
    ''' </summary>
    Public Overrides Property CharSet() As BinaryCharSet
        'Get-Prozedure der Eigenschaft "CharSet"
        Get
            Return MyBase.mv_Code
        End Get
        'Set-Prozedure der Eigenschaft "CharSet"
        Set(ByVal Value As BinaryCharSet)
            ' Each choice maps to one System.Text.Encoding stored in _TextConvert. Default uses
            ' Binary.AnsiEncoding.
            Select Case Value
                Case BinaryCharSet.Default
                    Me._TextConvert = Binary.AnsiEncoding
                Case BinaryCharSet.Ascii
                    Me._TextConvert = System.Text.Encoding.ASCII
                Case BinaryCharSet.UTF7
                    Me._TextConvert = System.Text.Encoding.UTF7
                Case BinaryCharSet.UTF8
                    Me._TextConvert = System.Text.Encoding.UTF8
                Case BinaryCharSet.UTF32
                    Me._TextConvert = System.Text.Encoding.UTF32
                ' UTF-16 follows the current byte order: "II" uses Encoding.Unicode and "MM" uses
                ' BigEndianUnicode. Any other order leaves _TextConvert unchanged, while mv_Code
                ' still becomes Unicode. This case needs _Convert to exist.
                Case BinaryCharSet.Unicode
                    Select Case Me._Convert.ByteOrder
                        Case ByteArray.eByteOrder.II : Me._TextConvert = System.Text.Encoding.Unicode
                        Case ByteArray.eByteOrder.MM : Me._TextConvert = System.Text.Encoding.BigEndianUnicode
                    End Select
                Case BinaryCharSet.Macintosh
                    ' The Macintosh choice is served by code page 10000 through
                    ' Encoding.GetEncoding.
                    Me._TextConvert = System.Text.Encoding.GetEncoding(10000)
                Case BinaryCharSet.CodePage
                    ' The code page number comes from mv_CodePageNumber, so that number has to be
                    ' set before CodePage is chosen.
                    Try
                        Me._TextConvert = System.Text.Encoding.GetEncoding(Me.mv_CodePageNumber)
                    Catch ex_ArgumentOutOfRange As ArgumentOutOfRangeException
                        'CodePage nicht unterstützt
                        [Error].Raise(-2147221499, "", ex_ArgumentOutOfRange.Source, Me.mv_CodePageNumber)
                        ' A code page that cannot be loaded is reported, and both the encoding and
                        ' the stored value fall back to Default.
                        Value = BinaryCharSet.Default
                        Me._TextConvert = Binary.AnsiEncoding
                    Catch ex_NotSupported As NotSupportedException
                        'Codepage ungültig
                        [Error].Raise(-2147221499, "", ex_NotSupported.Source, Me.mv_CodePageNumber)
                        Value = BinaryCharSet.Default
                        Me._TextConvert = Binary.AnsiEncoding
                    Catch ex As Exception
                        [Error].Raise(-2147221499, ex.Message, ex.Source, Me.mv_CodePageNumber)
                        Value = BinaryCharSet.Default
                        Me._TextConvert = Binary.AnsiEncoding
                    End Try
                ' Values outside the listed cases leave both the encoding and mv_Code unchanged.
                Case Else
                    Return
            End Select
            'Rückgabe des Property Code-Wert
            MyBase.mv_Code = Value
        End Set
    End Property
#Region "Admin"
    ''' <summary>
    ''' CInt throws an OverflowException for lengths above Int32.MaxValue. After a resize the
    ''' converter is re-fetched and the cursor goes back to 0.
    ''' </summary>
    Public Overrides Sub Resize(ByVal Length As UInt32)
        Me._Array.Resize(CInt(Length), True, False)
        Me._Convert = Me._Array.Convert
        mv_PositionCursor = 0
    End Sub

    ''' <summary>
    ''' Same as the UInt32 overload without the conversion: the array is resized, _Convert is
    ''' refreshed and the cursor is reset to 0.
    ''' </summary>
    Public Overrides Sub Resize(ByVal Length As Integer)
        Me._Array.Resize(Length, True, False)
        Me._Convert = Me._Array.Convert
        mv_PositionCursor = 0
    End Sub

    ''' <summary>
    ''' The byte length of the backing array, used throughout as the end bound for cursors.
    ''' </summary>
    Public Overrides ReadOnly Property Count() As Integer
        Get
            Return Me._Array.Length
        End Get
    End Property

    ''' <summary>
    ''' Appends by growing the array and copying Buffer behind the old end. For example, 10 existing
    ''' bytes plus 4 new ones give 14 bytes with the new data at 10-13. The cursor is not moved.
    ''' </summary>
    Public Overrides Function Add(ByVal Buffer() As Byte) As Boolean
        Dim BufferLength As Integer = Buffer.Length
        Dim ObjectCurrentLength As Integer = Me._Array.Length
        Me._Array.Resize(ObjectCurrentLength + BufferLength, False, True)
        Me._Convert = Me._Array.Convert
        Me._Array.CopyFrom(ObjectCurrentLength, Buffer, 0, BufferLength)
        Return True
    End Function

    ''' <summary>
    ''' Appends another Binary. Up to 256 KiB are copied in one call and larger sources in 256 KiB
    ''' slices.
    ''' </summary>
    Public Overrides Function Add(ByVal Buffer As Binary) As Boolean
        Dim BufferLength As Integer = Buffer.Count
        Dim ObjectCurrentLength As Integer = Me._Array.Length
        Me._Array.Resize(ObjectCurrentLength + BufferLength, False, True)

        ' Small sources are copied through a single getByteArray call.
        If BufferLength <= (256 * 1024) Then
            Me._Array.CopyFrom(ObjectCurrentLength, Buffer.getByteArray, 0, BufferLength)
            Return True
        End If

        ' Trace for 600000 source bytes: slices of 262144 go to offsets 0 and 262144, then a
        ' 75712-byte slice goes to 524288, all relative to the old end. BufferLength then reaches
        ' 0.
        Dim Length As Integer = (256 * 1024)
        Dim goCursor As Integer = 0
        Do
            ' Each slice is fetched from the source with getByteArray(goCursor, Length) and placed
            ' at the old length plus goCursor.
            Me._Array.CopyFrom(ObjectCurrentLength + goCursor, Buffer.getByteArray(goCursor, Length), 0, Length)
            goCursor += Length
            BufferLength -= Length
            If BufferLength < Length Then Length = BufferLength
        Loop While goCursor < Me._Array.Length AndAlso BufferLength > 0
        Return True
    End Function
#End Region

    'Einlesen einer Datei
    Public Overrides Function ReadFile(Optional ByVal fileName As String = "", Optional ByRef Count As Integer = -1) As Boolean
        ' Loads a file, or its first Count bytes, replacing the current contents. On success the
        ' file name is remembered in _File.
        Dim openSuccess As Boolean = False
        ' An empty name falls back to the file last read or written.
        If fileName.Length = 0 Then
            fileName = Me._File
        End If

        openSuccess = True
        ' Kept outside the Try so that the Finally block can close it. It is still Nothing if
        ' OpenRead failed.
        Dim FileSteam As IO.FileStream = Nothing
        Try
            'Datei öffnen
            FileSteam = IO.File.OpenRead(fileName)

            'Länge der Datei festlegen
            If Count = -1 Then
                ' -1 means the whole file. Count is ByRef and serves below as the counter of bytes
                ' still to read, so the caller sees what was left, which is 0 after a complete
                ' read.
                Count = CType(FileSteam.Length, Integer)
            Else
                ' A requested Count larger than the file is cut down to the file length.
                Count = System.Math.Min(CType(FileSteam.Length, Integer), Count)
            End If

            'Puffergrößen initialisierung
            Me._Array.Resize(Count, True, False)
            Me._Convert = Me._Array.Convert
            ' The cursor is reset because the old contents are gone after the resize.
            mv_PositionCursor = 0

            'Lesevariablen % Writevariablen
            Dim bufferReadCount As Integer = 0
            ' The chunk is min(Count, 256 KiB). For an empty file or Count 0 the buffer is empty
            ' and the first read returns 0.
            Dim Readbuffer() As Byte = New Byte((System.Math.Min(Count, (256 * 1024)) - 1)) {}
            Dim writebufferlength As Integer = Readbuffer.Length
            Dim inCount As Integer = 0

            'ReadLoop
            Do
                'Read
                bufferReadCount = FileSteam.Read(Readbuffer, 0, writebufferlength)
                ' A read of 0 means the end of the file.
                If bufferReadCount = 0 Then Exit Do
                'Write
                Me._Array.CopyFrom(inCount, Readbuffer, 0, bufferReadCount)
                ' Trace for a 300000-byte file: the first chunk is 262144, Count becomes 37856,
                ' the chunk shrinks to that size, and the second pass ends with Count 0.
                inCount += writebufferlength
                Count -= writebufferlength
                If Count >= writebufferlength Then
                Else
                    writebufferlength = Count
                End If
                ' Any one of the three checks stops the loop once the array is full or nothing is
                ' left to read.
                If inCount >= Me._Array.Length Then Exit Do
                If writebufferlength = 0 Then Exit Do
                If Count = 0 Then Exit Do
            Loop

            'Puffer freigeben
            Readbuffer = Nothing

            'Binary Datei Variable setzen
            Me._File = fileName
        Catch ex As Exception
            ' The error code is the base number offset by Err.Number. The message carries the file
            ' name and Count. The Finally below still runs after this Return.
            [Error].Raise(-2147221504 + Err.Number, CStr(Err.Number) & E_PROG_ERROR & ex.Message, Me._ObjectName, fileName & " Count=" & Count.ToString & ")")
            Return False
        Finally
            ' Each call is wrapped on its own so that a Nothing or already closed stream cannot
            ' raise from the Finally block.
            Try : FileSteam.Close() : Catch : End Try
            Try : FileSteam.Dispose() : Catch : End Try
        End Try
        Return True    'Meldung der erfolgreichen Ausführung
    End Function

    'Schreiben in eine Datei
    Public Overrides Function WriteFile(Optional ByVal fileName As String = "") As Boolean

        ' Writes the whole array to a file. With Backup set, an existing file is first moved aside
        ' and restored if writing fails.
        If String.IsNullOrEmpty(fileName) = True Then
            fileName = Me._File
        End If
        ' With no name given and none remembered, nothing is written and False is returned.
        If String.IsNullOrEmpty(fileName) = True Then Return False

        'Sicherung anlegen
        Dim tempfile As String = Nothing
        Dim dobackup As Boolean = False
        Try
            ' The backup is a move to a temporary name in the same folder with the file name and
            ' "." as prefix. The target path is therefore free when the new file is opened.
            If Me.Backup = True Then
                'Soll eine Sicherheitskopie erstellt werden
                If IO.File.Exists(fileName) = True Then
                    tempfile = RenraRia.Path.GetTemporaryFileName( _
                               IO.Path.GetDirectoryName(fileName), False, IO.Path.GetFileName(fileName) & ".")
                    ' From here on dobackup tells the Catch block to restore this file.
                    IO.File.Move(fileName, tempfile)
                    dobackup = True
                End If
            End If

            'Datei öffnen
            Dim FileSteam As IO.FileStream = Nothing
            Try
                'Datei überschreiben
                FileSteam = IO.File.OpenWrite(fileName)

                'Bufferinitialisierung und Writepositionberechung festlegen
                Dim Writebuffer() As Byte = New Byte((16 * 1024) - 1) {}
                ' The data go out in 16 KiB blocks. endLength is the tail that does not fill a
                ' whole block.
                Dim endLength As Integer = Me._Array.Length Mod 16384
                Dim VorlenghtCursor As Integer = 0
                ' The last start offset of a full block. For 40000 bytes, endLength is 7232 and
                ' the loop writes blocks at 0 and 16384, then the tail goes at 32768. For 100
                ' bytes this value is negative, so only the tail is written.
                Dim LastLenghtCursor As Integer = Me._Array.Length - 16384 - endLength

                'Leseschleife für die vollen Inhalt anhand Writebufferlength
                'bis auf den letzten Inhalt, da dieser nicht immer durch Writebufferlenght teilbar ist.
                For ReadCursor As Integer = VorlenghtCursor To LastLenghtCursor Step 16384
                    ' Each full block is copied out of the ByteArray into the reusable buffer and
                    ' then written.
                    Me._Array.CopyTo(ReadCursor, Writebuffer, 0, 16384)
                    FileSteam.Write(Writebuffer, 0, 16384)
                Next

                'Schreiben der Letzen Buffer verschieden von Null!!
                If endLength > 0 Then
                    ' The tail starts at Length minus endLength. An exact multiple of 16384 has no
                    ' tail.
                    Me._Array.CopyTo(Me._Array.Length - endLength, Writebuffer, 0, endLength)
                    FileSteam.Write(Writebuffer, 0, endLength)
                End If
            Finally
                'Ressourcen freigeben
                'Einstellen der Streamlänge
                If FileSteam Is Nothing = False Then
                    ' File.OpenWrite does not shorten an existing file, so old trailing bytes are
                    ' cut off here. With a backup the file was moved away first and is new, so the
                    ' cut is skipped.
                    If Backup = False Then
                        FileSteam.SetLength(Me._Array.Length)
                    End If
                    FileSteam.Flush()
                    FileSteam.Close()
                    FileSteam.Dispose()
                End If
            End Try

            'Binary Datei Variable setzen
            Me._File = fileName

            'Wenn Sicherung erstellt wurde, Sicherung löschen
            If dobackup = True Then IO.File.Delete(tempfile)

            Return True
        Catch ex As Exception
            [Error].Raise(-2147221504 + Err.Number, CStr(Err.Number) & E_PROG_ERROR & ex.Message, Me._ObjectName, fileName)
            ' Restores the moved-aside original in place of the partly written file.
            If dobackup = True Then
                If IO.File.Exists(fileName) = True Then IO.File.Delete(fileName)
                IO.File.Move(tempfile, fileName)
            End If
            Return False
        Finally
            ' Runs on success and on failure alike, leaving the cursor at the end of the data.
            Me.mv_PositionCursor = Me._Array.Length
        End Try
    End Function

    ''' <summary>
    ''' Writes all bytes to the given stream in 512-byte blocks. The block and tail arithmetic is
    ''' the same as in the file overload.
    ''' </summary>
    Public Overrides Function WriteFile(ByVal ddStream As IO.Stream) As Boolean
        Dim Success As Boolean = False

        'Bei nicht Beschreibbaren Stream abbruch
        If ddStream Is Nothing OrElse ddStream.CanWrite = False Then Return False
        Success = True

        Try
            Try
                'Bufferinitialisierung und Writeposition berechung festlegen
                Dim endLength As Integer = Me._Array.Length Mod 512
                Dim Writebuffer() As Byte = New Byte(512 - 1) {}

                ' For 1300 bytes, endLength is 276 and blocks go at 0 and 512, then the tail at
                ' 1024.
                For readCursor As Integer = 0 To Me._Array.Length - 512 - endLength Step 512
                    Me._Array.CopyTo(readCursor, Writebuffer, 0, 512)
                    ddStream.Write(Writebuffer, 0, 512)
                Next

                'Schreiben der Letzen Buffer verschieden von Null!!
                If endLength > 0 Then
                    ' The tail gets its own write because the loop only covers whole 512-byte
                    ' blocks.
                    Me._Array.CopyTo(Me._Array.Length - endLength, Writebuffer, 0, endLength)
                    ddStream.Write(Writebuffer, 0, endLength)
                End If
            Finally
                ' The caller's stream is flushed, closed and disposed here, even when writing
                ' failed, so it cannot be used after this call.
                If Not ddStream Is Nothing Then
                    ddStream.Flush()
                    ddStream.Close()
                    ddStream.Dispose()
                End If
            End Try
            Return True
        Catch ex As Exception
            [Error].Raise(-2147221504 + Err.Number, CStr(Err.Number) & E_PROG_ERROR & ex.Message, Me._ObjectName, "")
            Return False
        Finally
            ' As in the file overload, the cursor ends at the array length whatever the outcome.
            Me.mv_PositionCursor = Me._Array.Length
        End Try
    End Function
#Region "Read"
    ''' <summary>
    ''' Decodes Length bytes at the cursor with _TextConvert and moves the cursor past them. -1
    ''' reads to the end, and an over-long Length is cut down after an error report.
    ''' </summary>
    Public Overrides Function getStringByCursor(Optional ByVal Length As Integer = -1) As String
        'Rückgabe der Zeichenfolge
        Static errSource As String = Me._ObjectName & ".getStringByCursor"
        ' errSource is a Static local, so it is built on the first call for each instance with the
        ' _ObjectName of that moment.
        Dim Cursor As Integer = Nothing
        Dim buf() As Byte = Nothing
        Dim readstring As String = ""

        'Fehlerprüfung "Lesefehler (Wert)"
        If mv_PositionCursor >= Me._Array.Length Then
            [Error].Raise(-2147221500, "", errSource, mv_PositionCursor.ToString)
            Return ""
        End If

        'Startpunkt und Anzahl der zu lesende Bytefolge abfragen
        Cursor = mv_PositionCursor
        ' For example, with 20 bytes and the cursor at 5, -1 becomes 15.
        If Length = -1 Then
            Length = Me._Array.Length - Cursor
        End If

        'Fehlerprüfung der Ränge
        If (Cursor + Length) > Me._Array.Length Then
            [Error].Raise(-2147221501, "", errSource, (mv_PositionCursor.ToString & ";" & Length.ToString))

            'Maximal durchführbare Länge berechnen
            Length = Me._Array.Length - Cursor
        End If

        'Kursor auf das Ende der Bytefolge setzen
        mv_PositionCursor = Cursor + Length
        ' A Length of 0, given explicitly or left after clipping, takes the Else branch: the
        ' cursor moves to the end and an error is reported.
        If Length > 0 Then
            mv_PositionCursor = Cursor + Length
            ReDim buf(Length - 1)
            Me._Array.CopyTo(Cursor, buf, 0, Length)
            Try
                readstring = Me._TextConvert.GetString(buf, 0, Length)
            Finally
                buf = Nothing
            End Try
        Else
            ' Pins the cursor to the end so that callers reading in a loop stop.
            mv_PositionCursor = Me._Array.Length
            [Error].Raise(-2147221500, "", errSource, mv_PositionCursor.ToString & ";" & Length.ToString)
            Return ""
        End If

        'Rückgabe der Zeichenfolge
        Return readstring
    End Function

    ''' <summary>
    ''' Like getStringByCursor but for an explicit offset, and the cursor is not moved. Cursor 0
    ''' with Length -1 decodes the whole array.
    ''' </summary>
    Public Overrides Function getString(Optional ByVal Cursor As Integer = 0, Optional ByVal Length As Integer = -1) As String
        'Rückgabe der Zeichenfolge
        Static errSource As String = Me._ObjectName & ".getString"
        Dim buf() As Byte = Nothing
        Dim readstring As String = ""

        ' -1 means from Cursor to the end.
        If Length = -1 Then
            Length = Me._Array.Length - Cursor
        End If

        'Length Fehlerprüfung der Ränge
        If (Cursor + Length) > Me._Array.Length Then
            Length = Me._Array.Length - Cursor
            [Error].Raise(-2147221501, "", errSource, (Cursor.ToString & ";" & Length.ToString))
        End If

        ' Nothing is decoded for a zero or negative length, for example an empty array or a Cursor
        ' at the end. That case is reported and gives "".
        If Length > 0 Then
            ReDim buf(Length - 1)
            Me._Array.CopyTo(Cursor, buf, 0, Length)
            Try
                readstring = Me._TextConvert.GetString(buf, 0, Length)
            Finally
                buf = Nothing
            End Try
        Else
            ' The report carries the cursor and the clipped length.
            [Error].Raise(-2147221500, "", errSource, (Cursor.ToString & ";" & Length.ToString))
            Return ""
        End If

        'Rückgabe der Zeichenfolge
        Return readstring
    End Function

    ''' <summary>
    ''' Reads a zero-terminated string starting at Cursor, without the terminator. A Length of 1 or
    ''' more limits the search, and 0 searches to the end.
    ''' </summary>
    Public Overrides Function getASCIIZ(Optional ByVal Cursor As Integer = 0, Optional ByVal Length As Integer = 0) As String
        'Rückgabe der Zeichenfolge
        'Prüfung "Lesefehler (Cursor)"
        If Cursor < 0 Then Cursor = 0
        ' A negative Cursor was already clamped to 0. A start at or past the end gives "".
        If Cursor >= Me._Array.Length Then
            [Error].Raise(-2147221500, "", Me._ObjectName & ".getASCIIZ", Cursor.ToString)
            Return ""
        End If

        Dim cursorMark As Integer

        'ASCIIZ Ende anhand der Länge testen
        If Length >= 1 Then
            'wenn Cursor + Length gößer als maximal länge dann kürzen
            If (Cursor + Length) > Me._Array.Length Then
                Length = Me._Array.Length - Cursor
            End If
            ' After clipping, a start at the last byte with Length 1 still gives a 1-byte window.
            If Length < 1 Then Return ""

            'Suchen des Nullzeichen in der Länge
            cursorMark = Me._Array.IndexOf(CType(0, Byte), Cursor, Length)
            ' Without a terminator inside the window, the whole window is taken. For example,
            ' "ABC" with Length 2 gives "AB".
            If cursorMark = -1 Then cursorMark = Cursor + Length
        Else
            'Suchen des Nullzeichen in der gesamten Länge
            cursorMark = Me._Array.IndexOf(CType(0, Byte), Cursor)
            ' Without a terminator, the text runs to the end of the array.
            If cursorMark = -1 Then cursorMark = Me._Array.Length
        End If

        'Buffer initialisierung und Amplitude berechnung festlegen
        Dim buf() As Byte = Nothing
        ' The buffer holds exactly the bytes before the terminator. For "AB\0CD" from 0 that is 2
        ' bytes. A terminator right at Cursor gives an empty buffer and "".
        ReDim buf(cursorMark - Cursor - 1)
        Dim readstring As String = Nothing

        'CopyTo(Quell Startposition,ZielArray,Startpunkt in Zielarray,Anzahl) Byteweise Kopieren
        Me._Array.CopyTo(Cursor, buf, 0, buf.Length)
        Try
            'Zeichenfolge zurückgeben
            readstring = Me._TextConvert.GetString(buf, 0, (cursorMark - Cursor))
        Finally
            buf = Nothing
        End Try

        Return readstring
    End Function

    ''' <summary>
    ''' Reads a zero-terminated string at the cursor and leaves the cursor just past the terminator,
    ''' so repeated calls walk a list of such strings.
    ''' </summary>
    Public Overrides Function getASCIIZByCursor() As String
        'Rückgabe der Zeichenfolge
        Dim buf() As Byte
        Dim readstring As String
        Dim cursorMark As Integer
        Dim Cursor As Integer = Me.mv_PositionCursor

        'Prüfung "Lesefehler (Cursor)"
        If Cursor >= Me._Array.Length Then
            [Error].Raise(-2147221500, "", Me._ObjectName & ".getASCIIZByCursor", Cursor.ToString)
            mv_PositionCursor = Me._Array.Length
            Return ""
        End If

        ' The search runs from the cursor to the end of the array.
        cursorMark = Me._Array.IndexOf(CType(0, Byte), Cursor)

        'Null Kursor ersetzen durch Length
        If cursorMark = -1 Then cursorMark = Me._Array.Length

        'Kursor positionieren
        mv_PositionCursor = cursorMark + 1

        'Buffer initialisierung und Amplitude berechnung festlegen
        ReDim buf(cursorMark - Cursor - 1)

        'CopyTo(Quell Startposition,ZielArray,Startpunkt in Zielarray,Anzahl) Byteweise Kopieren
        Me._Array.CopyTo(Cursor, buf, 0, buf.Length)
        ' For "AB\0CD" with the cursor at 0, this returns "AB" and the cursor is now 3. When no
        ' terminator exists, the cursor is set to Length + 1.
        Try
            'Zeichenfolge zurückgeben
            readstring = Me._TextConvert.GetString(buf, 0, (cursorMark - Cursor))
        Finally
            buf = Nothing
        End Try
        Return readstring
    End Function

    ''' <summary>
    ''' Reads from Cursor up to, but not including, the first byte equal to the end mark. Without a
    ''' match it reads to the end. The cursor is not moved.
    ''' </summary>
    Public Overrides Function getString2EndMark(ByVal EndMarkOrTermChar As Char, ByVal Cursor As Integer) As String
        'Rückgabe der Zeichenfolge
        'Prüfung "Lesefehler (Cursor)"
        If Cursor < 0 Then Cursor = 0
        If Cursor >= Me._Array.Length Then
            [Error].Raise(-2147221500, "", Me._ObjectName & ".getASCIIZ", Cursor.ToString)
            Return ""
        End If

        Dim buf() As Byte
        Dim readstring As String
        ' Only the low 8 bits of the character are searched for, so a character above U+00FF
        ' matches the byte of its low half.
        Dim cursorMark As Integer = Me._Array.IndexOf(CByte(AscW(EndMarkOrTermChar) And 255), Cursor)

        ' Without a match the string runs to the end of the array. A match right at Cursor gives
        ' "".
        If cursorMark = -1 Then cursorMark = Me._Array.Length

        'Buffer initialisierung und Amplitude berechnung festlegen
        ReDim buf(cursorMark - Cursor - 1)

        'CopyTo(Quell Startposition,ZielArray,Startpunkt in Zielarray,Anzahl) Byteweise Kopieren
        Me._Array.CopyTo(Cursor, buf, 0, buf.Length)
        Try
            'Zeichenfolge zurückgeben
            readstring = Me._TextConvert.GetString(buf, 0, (cursorMark - Cursor))
        Finally
            buf = Nothing
        End Try

        Return readstring
    End Function

    ''' <summary>
    ''' Inserts the encoded string at the cursor by building a new array one string-length longer,
    ''' then moves the cursor just past the inserted bytes.
    ''' </summary>
    Public Overrides Function insStringByCursor(ByVal strValue As String) As Boolean
        Dim buf() As Byte
        Dim Amplitude As Integer
        ' The length is in encoded bytes, not characters, so it fits the _TextConvert that
        ' GetBytes uses below.
        Dim Length As Integer = Me._TextConvert.GetByteCount(strValue)
        Dim ObjectOldLength As Integer = Me._Array.Length
        Dim Cursor As Integer = Me.mv_PositionCursor
        If Cursor < 0 Then Cursor = 0
        ' An empty string changes nothing and counts as success.
        If Length = 0 Then Return True
        ' Cursor equal to the length is allowed and appends. A Cursor beyond the end is refused.
        If Cursor > ObjectOldLength Then
            [Error].Raise(-2147221500, "", Me._ObjectName & ".insString", Cursor.ToString & ";" & Length.ToString)
            Return False
        End If

        'Länge anpassen und erweitern
        Dim newArray As New ByteArray(ObjectOldLength + Length, Me._Convert.ByteOrder, ByteArray.SourceType.Automatic)

        'Daten vor dem Cursor kopieren
        buf = New Byte(System.Math.Min(ObjectOldLength, (256 * 1024)) - 1) {}
        ' Head and tail are copied in chunks of at most 256 KiB. A chunk of 0 happens only for an
        ' empty array, and then neither loop runs.
        Amplitude = buf.Length
        For goCursor As Integer = 0 To Cursor - 1 Step Amplitude
            ' The last head chunk is cut to end exactly at Cursor.
            If goCursor + Amplitude > Cursor Then Amplitude = Cursor - goCursor
            Me._Array.CopyTo(goCursor, buf, 0, Amplitude)
            newArray.CopyFrom(goCursor, buf, 0, Amplitude)
        Next goCursor

        'Einfügen String
        newArray.CopyFrom(Cursor, Me._TextConvert.GetBytes(strValue))

        'Daten verschieben
        Amplitude = buf.Length
        ' The tail is copied to its old offset plus Length. For 10 bytes, cursor 4 and a 3-byte
        ' string, bytes 4-9 move to 7-12, the string fills 4-6, and the new length is 13.
        For copyCursor As Integer = Cursor To ObjectOldLength - 1 Step Amplitude
            ' The last tail chunk is cut so that it does not read past the old end.
            If copyCursor + Amplitude > ObjectOldLength Then Amplitude = ObjectOldLength - copyCursor
            Me._Array.CopyTo(copyCursor, buf, 0, Amplitude)
            newArray.CopyFrom(copyCursor + Length, buf, 0, Amplitude)
        Next copyCursor

        'Puffer freigeben
        buf = Nothing
        ' The old array is released only after every byte has been copied out. The converter is
        ' then re-fetched for the new array.
        Me._Array.Dispose()
        Me._Array = newArray
        Me._Convert = Me._Array.Convert
        ' The cursor ends just after the inserted text, at 7 in the example above.
        Me.mv_PositionCursor = Cursor + Length
        Return True
    End Function

    ''' <summary>
    ''' Same insertion as insStringByCursor, but at an explicit offset, and the cursor is left
    ''' unchanged.
    ''' </summary>
    Public Overrides Function insString(ByVal strValue As String, Optional ByVal Cursor As Integer = -1) As Boolean
        Dim buf() As Byte
        Dim Amplitude As Integer
        Dim ObjectOldLength As Integer
        Dim strLength As Integer = Me._TextConvert.GetByteCount(strValue)
        ObjectOldLength = Me._Array.Length

        ' A negative Cursor, the default -1, means append at the end.
        If Cursor < 0 Then
            Cursor = ObjectOldLength
        End If

        ' The cursor check comes after this early return, so an empty string succeeds whatever
        ' Cursor is.
        If strLength = 0 Then Return True

        'Testen Cursor größer als Länge des Streams? Gleich ist OK.
        If Cursor > ObjectOldLength Then
            [Error].Raise(-2147221500, "", Me._ObjectName & ".insString", Cursor.ToString & ";" & strLength.ToString)
            Return False
        End If

        'Länge anpassen und erweitern
        Dim newArray As New ByteArray(ObjectOldLength + strLength, Me._Convert.ByteOrder, ByteArray.SourceType.Automatic)

        'Daten vor dem Cursor kopieren
        buf = New Byte(System.Math.Min(ObjectOldLength, (256 * 1024)) - 1) {}
        Amplitude = buf.Length
        For goCursor As Integer = 0 To Cursor - 1 Step Amplitude
            If goCursor + Amplitude > Cursor Then Amplitude = Cursor - goCursor
            Me._Array.CopyTo(goCursor, buf, 0, Amplitude)
            newArray.CopyFrom(goCursor, buf, 0, Amplitude)
        Next goCursor

        'Einfügen String
        newArray.CopyFrom(Cursor, Me._TextConvert.GetBytes(strValue))

        'Daten verschieben
        Amplitude = buf.Length
        ' The tail moves by strLength bytes, exactly as in insStringByCursor.
        For copyCursor As Integer = Cursor To ObjectOldLength - 1 Step Amplitude
            If copyCursor + Amplitude > ObjectOldLength Then Amplitude = ObjectOldLength - copyCursor
            Me._Array.CopyTo(copyCursor, buf, 0, Amplitude)
            newArray.CopyFrom(copyCursor + strLength, buf, 0, Amplitude)
        Next copyCursor

        'Puffer freigeben
        buf = Nothing
        ' The old storage is released and _Convert is rebuilt, so typed reads see the new array.
        Me._Array.Dispose()
        Me._Array = newArray
        Me._Convert = Me._Array.Convert
        Return True
    End Function

    ''' <summary>
    ''' Reads from the cursor up to the first byte equal to the low 8 bits of the end mark, then
    ''' puts the cursor just past that byte.
    ''' </summary>
    Public Overrides Function getString2EndMark(ByVal EndMarkOrTermChar As Char) As String
        'Rückgabe der Zeichenfolge
        Dim cursorMark As Integer
        Dim Cursor As Integer = Me.mv_PositionCursor

        If Cursor >= Me._Array.Length Then
            'Cursor größer als Länge des Streams
            [Error].Raise(-2147221500, "", Me._ObjectName & ".getString2EndMark", Cursor.ToString)
            mv_PositionCursor = Me._Array.Length
            Return ""
        End If

        'Suchen des Zeichen
        cursorMark = Me._Array.IndexOf(CByte(AscW(EndMarkOrTermChar) And 255), Cursor)

        'Kursor positionieren
        If cursorMark = -1 Then cursorMark = Me._Array.Length
        ' Without a match the cursor becomes Length + 1, past the end, so the next cursor read is
        ' reported as out of range.
        mv_PositionCursor = cursorMark + 1

        ' The bytes are fetched through a fresh Convert view of the array and decoded. A match at
        ' the cursor gives "".
        Return Me._TextConvert.GetString(Me._Array.Convert.ReadByteArray(Cursor, cursorMark - Cursor), 0, cursorMark - Cursor)
    End Function

    ''' <summary>
    ''' Splits the whole array at each Separator byte and decodes every piece. Count caps the number
    ''' of pieces, and the last piece takes the rest.
    ''' </summary>
    Public Overrides Function SplitBinary(ByVal Separator As Byte, Optional ByVal Count As Integer = -1) As List(Of String)
        'Aufteilen der Bytefolge anhand eines Trennbytes
        Dim parts As List(Of String)
        Dim endCursor As Integer
        Dim startCursor As Integer = 0
        parts = New List(Of String)
        ' Count 0 asks for no pieces at all.
        If Count = 0 Then Return parts

        Do
            ' Count counts down the pieces left. With the default -1 it goes -2, -3 and so on and
            ' never reaches 0, so there is no cap.
            Count -= 1
            endCursor = Me._Array.IndexOf(Separator, startCursor)
            ' For "a,b,c" with a comma and Count 2, the pieces are "a" and then "b,c". With Count
            ' -1 they are "a", "b" and "c". Neighbouring separators give empty pieces.
            If endCursor = -1 OrElse Count = 0 Then
                endCursor = Me._Array.Length
                parts.Add(Me._TextConvert.GetString(Me._Convert.ReadByteArray(startCursor, endCursor - startCursor), 0, endCursor - startCursor))
                Return parts
            End If
            parts.Add(Me._TextConvert.GetString(Me._Convert.ReadByteArray(startCursor, endCursor - startCursor), 0, endCursor - startCursor))
            startCursor = endCursor + 1
        Loop
    End Function

    ''' <summary>
    ''' Copies Length bytes at the cursor into a new array and moves the cursor past them. -1 means
    ''' to the end.
    ''' </summary>
    Public Overrides Function getByteArrayByCursor(Optional ByVal Length As Integer = -1) As Byte()
        Dim Cursor As Integer = Me.mv_PositionCursor
        ' For example, with 20 bytes and the cursor at 12, Length becomes 8.
        If Length < 0 Then Length = Me._Array.Length - Cursor

        If Me._Array.Length > 0 Then
            ' The cursor only moves when the whole range fits. Otherwise the range is reported and
            ' an empty array is returned.
            If (Cursor + Length) <= Me._Array.Length Then
                Dim buf(Length - 1) As Byte
                Me._Array.CopyTo(Cursor, buf, 0, Length)
                Me.mv_PositionCursor = Cursor + Length
                Return buf
            End If
            [Error].Raise(-2147221500, "", Me._ObjectName, Cursor.ToString & ";" & Length.ToString)
        End If
        Return New Byte() {}
    End Function

    ''' <summary>
    ''' Copies a range into a new array without touching the cursor. The defaults copy everything,
    ''' and a negative Cursor counts as 0.
    ''' </summary>
    Public Overrides Function getByteArray(Optional ByVal Cursor As Integer = -1, Optional ByVal Length As Integer = -1) As Byte()
        If Cursor < 0 Then Cursor = 0
        If Length < 0 Then Length = Me._Array.Length - Cursor

        ' An empty source gives an empty array without any error report.
        If Me._Array.Length > 0 Then
            If (Cursor + Length) <= Me._Array.Length Then
                Dim buf(Length - 1) As Byte
                Me._Array.CopyTo(Cursor, buf, 0, Length)
                Return buf
            End If
            [Error].Raise(-2147221500, "", Me._ObjectName, Cursor.ToString & ";" & Length.ToString)
        End If
        Return New Byte() {}
    End Function

    ''' <summary>
    ''' Copies Length bytes starting at Cursor into the caller's Buffer at Offset. Length is ByRef,
    ''' so a -1 comes back as the number of bytes actually asked for.
    ''' </summary>
    Public Overrides Function WriteToByteArray(ByVal Buffer() As Byte, ByVal Offset As Integer, Optional ByVal Cursor As Integer = 0, Optional ByRef Length As Integer = -1) As Boolean
        'Kopiert Daten aus dem Binary in ein Byte-Array
        Try
            If Buffer Is Nothing Then
                [Error].Raise(-2147221500, "", Me._ObjectName, Cursor.ToString & ";" & Length.ToString & Offset.ToString)
                Return False
            End If
            ' The default -1 becomes the rest of the array from Cursor.
            If Length < 0 Then Length = Me._Array.Length - Cursor
            Me._Array.CopyTo(Cursor, Buffer, Offset, Length)
            Return True
        Catch ex As Exception
            ' Any copy failure, such as a buffer too small, is reported with the cursor, length,
            ' buffer size and offset, and False is returned.
            [Error].Raise(-2147221500, "", Me._ObjectName, Cursor.ToString & ";" & Length.ToString & CStr(Buffer.Length) & Offset.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same range rules as getByteArray, but the bytes come back as signed values through _Convert.
    ''' </summary>
    Public Overrides Function getSByteArray(Optional ByVal Cursor As Integer = -1, Optional ByVal Length As Integer = -1) As SByte()
        If Cursor < 0 Then Cursor = 0
        If Length < 0 Then Length = Me._Array.Length - Cursor

        If Me._Array.Length > 0 Then
            If (Cursor + Length) <= Me._Array.Length Then
                Return Me._Convert.ReadSByteArray(Cursor, Length)
            End If
            [Error].Raise(-2147221500, "", Me._ObjectName, Cursor.ToString & ";" & Length.ToString)
        End If
        Return New SByte() {}
    End Function

    ''' <summary>
    ''' Length counts UShort elements, not bytes. The fit check therefore doubles it, while Cursor
    ''' stays a byte offset.
    ''' </summary>
    Public Overrides Function getUShortArray(Optional ByVal Cursor As Integer = -1, Optional ByVal Length As Integer = -1) As UShort()
        If Cursor < 0 Then Cursor = 0
        ' For 10 bytes with Cursor 2, the default is (10 - 2) >> 1 = 4 elements. An odd last byte
        ' is ignored.
        If Length < 0 Then Length = (Me._Array.Length - Cursor) >> 1

        If Me._Array.Length > 0 Then
            ' 2 + (4 << 1) = 10 fits, so 4 values are decoded in the current byte order.
            If (Cursor + (Length << 1)) <= Me._Array.Length Then
                Return Me._Convert.ReadUShortArray(Cursor, Length)
            End If
            [Error].Raise(-2147221500, "", Me._ObjectName, Cursor.ToString & ";" & Length.ToString)
        End If
        Return New UShort() {}
    End Function

    Public Overrides Function getShortArray(Optional ByVal Cursor As Integer = -1, Optional ByVal Length As Integer = -1) As Short()
        If Cursor < 0 Then Cursor = 0
        If Length < 0 Then Length = (Me._Array.Length - Cursor) >> 1

        If Me._Array.Length > 0 Then
            If (Cursor + (Length << 1)) <= Me._Array.Length Then
                Return Me._Convert.ReadShortArray(Cursor, Length)
            End If
            [Error].Raise(-2147221500, "", Me._ObjectName, Cursor.ToString & ";" & Length.ToString)
        End If
        Return New Short() {}
    End Function

    Public Overrides Function getUIntegerArray(Optional ByVal Cursor As Integer = -1, Optional ByVal Length As Integer = -1) As UInteger()
        If Cursor < 0 Then Cursor = 0
        If Length < 0 Then Length = (Me._Array.Length - Cursor) >> 2

        If Me._Array.Length > 0 Then
            If (Cursor + (Length << 2)) <= Me._Array.Length Then
                Return Me._Convert.ReadUIntegerArray(Cursor, Length)
            End If
            [Error].Raise(-2147221500, "", Me._ObjectName, Cursor.ToString & ";" & Length.ToString)
        End If
        Return New UInteger() {}
    End Function

    Public Overrides Function getIntegerArray(Optional ByVal Cursor As Integer = -1, Optional ByVal Length As Integer = -1) As Integer()
        If Cursor < 0 Then Cursor = 0
        If Length < 0 Then Length = (Me._Array.Length - Cursor) >> 2

        If Me._Array.Length > 0 Then
            If (Cursor + (Length << 2)) <= Me._Array.Length Then
                Return Me._Convert.ReadIntegerArray(Cursor, Length)
            End If
            [Error].Raise(-2147221500, "", Me._ObjectName, Cursor.ToString & ";" & Length.ToString)
        End If
        Return New Integer() {}
    End Function

    Public Overrides Function getSingleArray(Optional ByVal Cursor As Integer = -1, Optional ByVal Length As Integer = -1) As Single()
        If Cursor < 0 Then Cursor = 0
        If Length < 0 Then Length = (Me._Array.Length - Cursor) >> 2

        If Me._Array.Length > 0 Then
            If (Cursor + (Length << 2)) <= Me._Array.Length Then
                Return Me._Convert.ReadSingleArray(Cursor, Length)
            End If
            [Error].Raise(-2147221500, "", Me._ObjectName, Cursor.ToString & ";" & Length.ToString)
        End If
        Return New Single() {}
    End Function

    ''' <summary>
    ''' As with the other typed arrays, Length is in elements, here 8 bytes each. For 20 bytes from
    ''' 0, the default is 2 elements and the last 4 bytes are ignored.
    ''' </summary>
    Public Overrides Function getDoubleArray(Optional ByVal Cursor As Integer = -1, Optional ByVal Length As Integer = -1) As Double()
        If Cursor < 0 Then Cursor = 0
        If Length < 0 Then Length = (Me._Array.Length - Cursor) >> 3

        If Me._Array.Length > 0 Then
            If (Cursor + (Length << 3)) <= Me._Array.Length Then
                Return Me._Convert.ReadDoubleArray(Cursor, Length)
            End If
            [Error].Raise(-2147221500, "", Me._ObjectName, Cursor.ToString & ";" & Length.ToString)
        End If
        Return New Double() {}
    End Function

    ''' <summary>
    ''' Cuts out Length bytes at the cursor as a new BigBinary and moves the cursor past them. The
    ''' copy has its own bytes, so changes to it do not reach this instance.
    ''' </summary>
    Public Overrides Function getSubBinaryByCursor(Optional ByVal Length As Integer = -1, Optional ByVal bytOrder As String = "", Optional ByVal Name As String = Nothing) As Binary
        If Me.mv_PositionCursor < 0 Then Me.mv_PositionCursor = 0
        Dim Cursor As Integer = Me.mv_PositionCursor

        ' Only "II" or "MM", in any letter case, are taken. Anything else, including the default
        ' "", gives the copy this instance's order.
        Select Case bytOrder.ToUpper()
            Case "II", "MM"
                bytOrder = bytOrder.ToUpper()
            Case Else
                bytOrder = Me.ByteOrder
        End Select

        ' A cursor at or past the end gives an empty base Binary carrying this instance's name and
        ' character settings.
        If Cursor >= Me._Array.Length Then
            If Name Is Nothing Then Name = Me._Name
            [Error].Raise(-2147221500, "", Me._ObjectName, Cursor.ToString)
            Return New Binary(Nothing, bytOrder, Name, Me.mv_Code, Me.mv_CodePageNumber)
        End If

        If Length < 0 Then Length = Me._Array.Length - Cursor
        If Name Is Nothing Then
            ' The default name records the range. For example, "img" at cursor 16 with length 8
            ' becomes "img(16;8)".
            Name = Me._Name & "(" & Cursor.ToString & ";" & Length.ToString & ")"
        End If

        If (Cursor + Length) <= Me._Array.Length Then
            ' The cursor advances before the copy is built, so a following cursor read starts
            ' right after the cut.
            Me.mv_PositionCursor = Cursor + Length
            Return New BigBinary(Me.getByteArray(Cursor, Length), bytOrder, Name, Me.mv_Code, Me.mv_CodePageNumber, ByteArray.SourceType.Automatic)
        End If

        ' An over-long request is reported, the cursor goes to the end, and the copy holds only
        ' the bytes that remain.
        Me.mv_PositionCursor = Me._Array.Length
        [Error].Raise(-2147221501, "", Me._ObjectName, Cursor.ToString & ";" & Length.ToString)
        Return New BigBinary(Me.getByteArray(Cursor, -1), bytOrder, Name, Me.mv_Code, Me.mv_CodePageNumber, ByteArray.SourceType.Automatic)
    End Function

    ''' <summary>
    ''' Copies a range into a new BigBinary at an explicit offset without touching the cursor. Large
    ''' ranges are moved in chunks of at most 512 KiB instead of one temporary array.
    ''' </summary>
    Public Overrides Function getSubBinary(ByVal Cursor As Integer, Optional ByVal Length As Integer = -1, Optional ByVal bytOrder As String = "", Optional ByVal SubName As String = Nothing) As Binary
        Dim targetCursor As Integer
        Dim buf() As Byte
        Dim bufLength As Integer
        Dim subBinary As BigBinary
        Dim remaining As Integer

        Select Case bytOrder.ToUpper()
            Case "II", "MM"
                bytOrder = bytOrder.ToUpper()
            Case Else
                bytOrder = Me.ByteOrder
        End Select

        If Cursor >= Me._Array.Length Then
            If SubName Is Nothing Then SubName = Me._Name
            [Error].Raise(-2147221500, "", Me._ObjectName, Cursor.ToString)
            ' A start at or past the end gives an empty base Binary, as in getSubBinaryByCursor.
            Return New Binary(Nothing, bytOrder, SubName, Me.mv_Code, Me.mv_CodePageNumber)
        End If

        If Length < 0 Then Length = Me._Array.Length - Cursor
        If SubName Is Nothing Then
            SubName = Me._Name & "(" & Cursor.ToString & ";" & Length.ToString & ")"
        End If

        If (Cursor + Length) <= Me._Array.Length Then
            ' The target is created at full size first, so each chunk can be written at its
            ' offset.
            subBinary = New BigBinary(Length, bytOrder, SubName, Me.mv_Code, Me.mv_CodePageNumber, ByteArray.SourceType.Automatic)
            ' The chunk is min(Length, 512 KiB). A Length of 0 gives an empty buffer, and the loop
            ' below does not run.
            buf = New Byte(System.Math.Min(Length, 524288) - 1) {}
            bufLength = buf.Length
            remaining = Length
            ' Trace for 1,200,000 bytes: chunks of 524288, 524288 and 151424 are copied, after
            ' which remaining is 0 and the loop ends. Cursor moves through the source and
            ' targetCursor through the copy in step.
            While targetCursor < Length OrElse remaining > 0
                Me.WriteToByteArray(buf, 0, Cursor, bufLength)
                ' This is the overload with a start offset, so bufLength bytes from buffer index 0
                ' are written at targetCursor.
                subBinary.setByteArray(targetCursor, buf, 0, bufLength)
                targetCursor += bufLength
                Cursor += bufLength
                remaining -= bufLength
                If remaining < 0 Then remaining = 0
                If remaining < bufLength Then bufLength = remaining
            End While
            Return subBinary
        End If

        ' An over-long range is reported and the copy holds only what remains from Cursor to the
        ' end.
        [Error].Raise(-2147221501, "", Me._ObjectName, Cursor.ToString & ";" & Length.ToString)
        Return New BigBinary(Me.getByteArray(Cursor, -1), bytOrder, SubName, Me.mv_Code, Me.mv_CodePageNumber, ByteArray.SourceType.Automatic)
    End Function
#End Region

    ''' <summary>
    ''' Writes bytes at the cursor and moves the cursor past them. -1 writes the whole buffer.
    ''' </summary>
    Public Overrides Function setByteArrayByCursor(ByVal bufferByteArray() As Byte, Optional ByVal Length As Integer = -1) As Boolean
        If Me.mv_PositionCursor < 0 Then Me.mv_PositionCursor = 0
        Dim Cursor As Integer = Me.mv_PositionCursor
        If Length < 0 Then Length = bufferByteArray.Length

        ' A cursor at the end is refused even for appending. Growing the array goes through Add,
        ' Resize or insert instead.
        If Cursor >= Me._Array.Length Then
            [Error].Raise(-2147221500, "", Me._ObjectName & ".getASCIIZ", Cursor.ToString)
            Me.mv_PositionCursor = Me._Array.Length
            Return False
        End If

        ' An empty buffer succeeds only when no bytes are asked for.
        If bufferByteArray.Length = 0 Then
            If Length > 0 Then Return False
            Return True
        End If

        If (Cursor + Length) <= Me._Array.Length Then
            'Write functions on any streams that expect the input of bytes to 
            'entirely copy its contents from the source and destination pointers.
            Me._Convert.WriteByteArray(Cursor, bufferByteArray, 0, Length)
            Me.mv_PositionCursor = Cursor + Length
            Return True
        End If
        ' A write that would run past the end is refused as a whole and the cursor is pinned to
        ' the end.
        [Error].Raise(-2147221500, "", Me._ObjectName, Cursor.ToString & ";" & Length.ToString)
        Me.mv_PositionCursor = Me._Array.Length
        Return False
    End Function

    'Kopiert Daten von einem Byte-Array in einen Binary-String
    Public Overrides Function setByteArray(ByVal Cursor As Integer, ByVal bufferByteArray() As Byte, Optional ByVal Length As Integer = -1) As Boolean
        'Prüfung der Länge und richtige Länge einstellen
        If Length < 0 Then Length = bufferByteArray.Length

        ' An empty source with a positive Length returns False, with no error report.
        If bufferByteArray.Length = 0 Then
            If Length > 0 Then Return False
            Return True
        End If

        ' The write goes ahead only if the whole range fits. Nothing is written partly.
        If (Cursor + Length) <= Me._Array.Length Then
            'Write functions on any streams that expect the input of bytes to 
            'entirely copy its contents from the source and destination pointers.
            Me._Convert.WriteByteArray(Cursor, bufferByteArray, 0, Length)
            Return True
        End If

        [Error].Raise(-2147221500, "", Me._ObjectName & ".setByteArray", Cursor.ToString & ";" & Length.ToString)
        Return False
    End Function

    ''' <summary>
    ''' Writes Length bytes taken from bufferByteArray at Start to offset Cursor. The cursor is not
    ''' moved.
    ''' </summary>
    Public Overrides Function setByteArray(ByVal Cursor As Integer, ByVal bufferByteArray() As Byte, ByVal Start As Integer, ByVal Length As Integer) As Boolean
        ' A negative Start is refused at once. A Start past the buffer end is not checked here.
        If Start < 0 Then Return False
        If Length < 0 Then
            ' A negative Length means the rest of the buffer from Start. For example, a 10-byte
            ' buffer with Start 4 gives 6, and a Start at or after the end gives False.
            Length = bufferByteArray.Length - Start
            If Length <= 0 Then Return False
        End If

        If bufferByteArray.Length = 0 Then
            If Length > 0 Then Return False
            Return True
        End If

        If Cursor + Length <= Me._Array.Length Then
            'Write functions on any streams that expect the input of bytes to 
            'entirely copy its contents from the source and destination pointers.
            Me._Convert.WriteByteArray(Cursor, bufferByteArray, Start, Length)
            Return True
        Else
            [Error].Raise(-2147221500, "", Me._ObjectName & ".setByteArray", Cursor.ToString & ";" & Start.ToString & ";" & Length.ToString)
            Return False
        End If
    End Function

    ''' <summary>
    ''' Signed-byte form of setByteArray. Each element is one byte, so Length is also the byte
    ''' count.
    ''' </summary>
    Public Overrides Function setSByteArray(ByVal Cursor As Integer, _
                                            ByVal bufferByteArray() As SByte, _
                                            Optional ByVal Length As Integer = -1) As Boolean
        'Prüfung der Länge und richtige Länge einstellen
        If Length < 0 Then Length = bufferByteArray.Length

        If bufferByteArray.Length = 0 Then
            If Length > 0 Then Return False
            Return True
        End If

        If (Cursor + Length) <= Me._Array.Length Then
            Me._Convert.WriteSByteArray(Cursor, bufferByteArray, 0, Length)
            Return True
        End If

        [Error].Raise(-2147221500, "", Me._ObjectName & ".setByteArray", Cursor.ToString & ";" & Length.ToString)
        Return False
    End Function

    ''' <summary>
    ''' Length counts UShort elements, and each takes 2 bytes written in the current byte order. An
    ''' empty array makes every call return False without an error report.
    ''' </summary>
    Public Overrides Function setUShortArray(ByVal Cursor As Integer, _
                                             ByVal bufferUShortArray() As UShort, _
                                             Optional ByVal Length As Integer = -1) As Boolean
        If Cursor < 0 Then Cursor = 0
        If Length < 0 Then Length = bufferUShortArray.Length

        If Me._Array.Length > 0 Then
            ' For a 10-byte array with Cursor 4, up to 3 elements fit, since 4 + (3 << 1) = 10.
            If (Cursor + (Length << 1)) <= Me._Array.Length Then
                Me._Convert.WriteUShortArray(Cursor, bufferUShortArray, 0, Length)
                Return True
            End If
            [Error].Raise(-2147221500, "", Me._ObjectName & ".setUShortArray", Cursor.ToString & ";" & Length.ToString)
        End If
        Return False
    End Function

    Public Overrides Function setShortArray(ByVal Cursor As Integer, _
                                            ByVal bufferShortArray() As Short, _
                                            Optional ByVal Length As Integer = -1) As Boolean
        If Cursor < 0 Then Cursor = 0
        If Length < 0 Then Length = bufferShortArray.Length

        If Me._Array.Length > 0 Then
            If (Cursor + (Length << 1)) <= Me._Array.Length Then
                Me._Convert.WriteShortArray(Cursor, bufferShortArray, 0, Length)
                Return True
            End If
            [Error].Raise(-2147221500, "", Me._ObjectName & ".setShortArray", Cursor.ToString & ";" & Length.ToString)
        End If
        Return False
    End Function

    Public Overrides Function setUIntegerArray(ByVal Cursor As Integer, _
                                               ByVal bufferUIntegerArray() As UInteger, _
                                               Optional ByVal Length As Integer = -1) As Boolean
        If Cursor < 0 Then Cursor = 0
        If Length < 0 Then Length = bufferUIntegerArray.Length

        If Me._Array.Length > 0 Then
            If (Cursor + (Length << 2)) <= Me._Array.Length Then
                Me._Convert.WriteUIntegerArray(Cursor, bufferUIntegerArray, 0, Length)
                Return True
            End If
            [Error].Raise(-2147221500, "", Me._ObjectName & ".setUIntegerArray", Cursor.ToString & ";" & Length.ToString)
        End If
        Return False
    End Function

    Public Overrides Function setIntegerArray(ByVal Cursor As Integer, _
                                              ByVal bufferIntegerArray() As Integer, _
                                              Optional ByVal Length As Integer = -1) As Boolean
        If Cursor < 0 Then Cursor = 0
        If Length < 0 Then Length = bufferIntegerArray.Length

        If Me._Array.Length > 0 Then
            If (Cursor + (Length << 2)) <= Me._Array.Length Then
                Me._Convert.WriteIntegerArray(Cursor, bufferIntegerArray, 0, Length)
                Return True
            End If
            [Error].Raise(-2147221500, "", Me._ObjectName & ".setIntegerArray", Cursor.ToString & ";" & Length.ToString)
        End If
        Return False
    End Function

    Public Overrides Function setSingleArray(ByVal Cursor As Integer, _
                                             ByVal bufferSingleArray() As Single, _
                                             Optional ByVal Length As Integer = -1) As Boolean
        If Cursor < 0 Then Cursor = 0
        If Length < 0 Then Length = bufferSingleArray.Length

        If Me._Array.Length > 0 Then
            If (Cursor + (Length << 2)) <= Me._Array.Length Then
                Me._Convert.WriteSingleArray(Cursor, bufferSingleArray, 0, Length)
                Return True
            End If
            [Error].Raise(-2147221500, "", Me._ObjectName & ".setSingleArray", Cursor.ToString & ";" & Length.ToString)
        End If
        Return False
    End Function

    Public Overrides Function setDoubleArray(ByVal Cursor As Integer, _
                                             ByVal bufferDoubleArray() As Double, _
                                             Optional ByVal Length As Integer = -1) As Boolean
        If Cursor < 0 Then Cursor = 0
        If Length < 0 Then Length = bufferDoubleArray.Length

        If Me._Array.Length > 0 Then
            If (Cursor + (Length << 3)) <= Me._Array.Length Then
                Me._Convert.WriteDoubleArray(Cursor, bufferDoubleArray, 0, Length)
                Return True
            End If
            [Error].Raise(-2147221500, "", Me._ObjectName & ".setDoubleArray", Cursor.ToString & ";" & Length.ToString)
        End If
        Return False
    End Function

#Region "BaseClass"
    ''' <summary>
    ''' Reads one byte at the cursor and advances it by one.
    ''' </summary>
    Public Overrides Function getByte() As Byte
        'Read Byte
        Dim valByte As Byte
        Try
            valByte = Me._Array(Me.mv_PositionCursor)
            Me.mv_PositionCursor += 1
        Catch
            ' A read past the end, or any other failure, is reported. The cursor then goes to the
            ' end and 0 is returned.
            [Error].Raise(-2147221500, "", Me._ObjectName & ".setByte", Me.mv_PositionCursor.ToString)
            Me.mv_PositionCursor = Me._Array.Length
            valByte = CType(0, Byte)
        End Try

        Return valByte
    End Function

    'Byte-Wert ermitteln
    Public Overrides Function getByte(ByVal Cursor As Integer) As Byte
        ' Reads a byte at an explicit offset without moving the cursor. Out-of-range and
        ' missing-array failures both give 0 after a report.
        Dim valByte As Byte
        Try
            valByte = Me._Array(Cursor)
        Catch ex As IndexOutOfRangeException
            [Error].Raise(-2147221500, "", Me._ObjectName & ".getByte", Cursor.ToString)
            valByte = CType(0, Byte)
        Catch ex As NullReferenceException
            ' This branch covers a missing backing array, as left by a constructor given Nothing.
            [Error].Raise(-2147221500, "", Me._ObjectName & ".getByte", Cursor.ToString)
            valByte = CType(0, Byte)
        End Try
        Return valByte
    End Function

    ''' <summary>
    ''' Reads one byte as a signed value and advances the cursor. Only an out-of-range index is
    ''' caught here.
    ''' </summary>
    Public Overrides Function getSByte() As SByte
        'Signed Byte Wert ermitteln und den Cursor entsprechend weitersetzen
        Dim myValueByte As Byte = Nothing

        'Read Byte
        Try
            myValueByte = Me._Array(Me.mv_PositionCursor)
        Catch ex As IndexOutOfRangeException
            [Error].Raise(-2147221500, "", Me._ObjectName & ".getSByte", Me.mv_PositionCursor.ToString)
            Me.mv_PositionCursor = Me._Array.Length
            Return CType(0, SByte)
        End Try
        Me.mv_PositionCursor += 1

        ' Bytes 0 to 127 keep their value.
        If myValueByte < 128 Then
            'Positive value
            Return CType(myValueByte, SByte)
        End If

        'Negative value
        myValueByte = CType(Not myValueByte, Byte)
        ' Two's complement by hand: for 200, Not gives 55, negating gives -55, and minus 1 gives
        ' -56, which equals 200 - 256.
        Return CType(CType(-CType(myValueByte, SByte), SByte) - 1, SByte)
    End Function

    'Signed Byte Wert ermitteln
    Public Overrides Function getSByte(ByVal Cursor As Integer) As SByte
        ' Same conversion as the cursor overload, at an explicit offset, with the cursor
        ' unchanged.
        Dim myValueByte As Byte = Nothing
        Dim myValueSByte As SByte = Nothing

        'Read Byte
        Try
            myValueByte = Me._Array(Cursor)
        Catch ex As IndexOutOfRangeException
            [Error].Raise(-2147221500, "", Me._ObjectName & ".getSByte", Cursor.ToString)
            myValueSByte = CType(0, SByte)
            Return myValueSByte
        End Try

        'Convert Byte to SByte
        If myValueByte < 128 Then
            'Positive value
            Return CType(myValueByte, SByte)
        End If

        'Negative value
        myValueByte = CType(Not myValueByte, Byte)
        Return CType(CType(-CType(myValueByte, SByte), SByte) - 1, SByte)
    End Function

    ''' <summary>
    ''' Reads 2 bytes at the cursor in the current byte order and advances the cursor by 2. On
    ''' failure the cursor goes to the end and 0 is returned.
    ''' </summary>
    Public Overrides Function getUShort() As UShort
        'UShort-Wert ermitteln und den Kursor entsprechend weitersetzen
        Dim retValue As UInt16
        Try
            retValue = Me._Convert.ReadUShort(Me.mv_PositionCursor)
            mv_PositionCursor += 2
        Catch
            [Error].Raise(-2147221500, "", Me._ObjectName & ".getSByte", Me.mv_PositionCursor.ToString)
            Me.mv_PositionCursor = Me._Array.Length
            retValue = CType(0, UInt16)
        End Try
        Return retValue
    End Function

    ''' <summary>
    ''' Explicit-offset form. On failure it returns 0 and the cursor is not touched.
    ''' </summary>
    Public Overrides Function getUShort(ByVal Cursor As Integer) As UShort
        'UShort-Wert ermitteln
        Dim retValue As UInt16
        Try
            retValue = Me._Convert.ReadUShort(Cursor)
        Catch
            [Error].Raise(-2147221500, "", Me._ObjectName & ".getSByte", Cursor.ToString)
            retValue = CType(0, UInt16)
        End Try
        Return retValue
    End Function

    ''' <summary>
    ''' Signed 16-bit form of getUShort. It also advances by 2 and pins the cursor to the end on
    ''' failure.
    ''' </summary>
    Public Overrides Function getShort() As Short
        'Short-Wert ermitteln und den Kursor entsprechend weitersetzen
        Dim retValue As Int16
        Try
            retValue = Me._Convert.ReadShort(Me.mv_PositionCursor)
            mv_PositionCursor += 2
        Catch
            [Error].Raise(-2147221500, "", Me._ObjectName & ".getSByte", Me.mv_PositionCursor.ToString)
            Me.mv_PositionCursor = Me._Array.Length
            retValue = CType(0, Int16)
        End Try
        Return retValue
    End Function

    Public Overrides Function getShort(ByVal Cursor As Integer) As Short
        'Short-Wert ermitteln
        Dim retValue As Int16
        Try
            retValue = Me._Convert.ReadShort(Cursor)
        Catch
            [Error].Raise(-2147221500, "", Me._ObjectName & ".getSByte", Cursor.ToString)
            retValue = CType(0, Int16)
        End Try
        Return retValue
    End Function

    ''' <summary>
    ''' Reads 4 bytes as an unsigned 32-bit value at the cursor and advances the cursor by 4. With
    ''' "MM" the first byte is the most significant.
    ''' </summary>
    Public Overrides Function getUInteger() As UInteger
        'UInteger-Wert ermitteln und den Kursor entsprechend weitersetzen
        Dim RetValue As UInt32
        Try
            RetValue = Me._Convert.ReadUInteger(Me.mv_PositionCursor)
            mv_PositionCursor += 4
        Catch
            [Error].Raise(-2147221500, "", Me._ObjectName & ".getSByte", Me.mv_PositionCursor.ToString)
            Me.mv_PositionCursor = Me._Array.Length
            RetValue = CType(0, UInt32)
        End Try
        Return RetValue
    End Function

    Public Overrides Function getUInteger(ByVal Cursor As Integer) As UInteger
        'UInteger-Wert ermitteln
        Dim RetValue As UInt32
        Try
            RetValue = Me._Convert.ReadUInteger(Cursor)
        Catch
            [Error].Raise(-2147221500, "", Me._ObjectName & ".getSByte", Cursor.ToString)
            RetValue = CType(0, UInt32)
        End Try
        Return RetValue
    End Function

    Public Overrides Function getInteger() As Integer
        'Integer-Wert ermitteln und den Kursor entsprechend weitersetzen
        Dim RetValue As Int32
        Try
            RetValue = Me._Convert.ReadInteger(Me.mv_PositionCursor)
            mv_PositionCursor += 4
        Catch
            [Error].Raise(-2147221500, "", Me._ObjectName & ".getSByte", Me.mv_PositionCursor.ToString)
            Me.mv_PositionCursor = Me._Array.Length
            RetValue = CType(0, Int32)
        End Try
        Return RetValue
    End Function

    Public Overrides Function getInteger(ByVal Cursor As Integer) As Integer
        'Integer-Wert ermitteln
        Dim RetValue As Int32
        Try
            RetValue = Me._Convert.ReadInteger(Cursor)
        Catch
            [Error].Raise(-2147221500, "", Me._ObjectName & ".getSByte", Cursor.ToString)
            RetValue = CType(0, Int32)
        End Try
        Return RetValue
    End Function

    Public Overrides Function getSingle() As Single
        'Single-Wert ermitteln und den Kursor entsprechend weitersetzen
        Dim RetValue As Single
        Try
            RetValue = Me._Convert.ReadSingle(Me.mv_PositionCursor)
            mv_PositionCursor += 4
        Catch
            [Error].Raise(-2147221500, "", Me._ObjectName & ".getSByte", Me.mv_PositionCursor.ToString)
            Me.mv_PositionCursor = Me._Array.Length
            RetValue = CType(0, Single)
        End Try
        Return RetValue
    End Function

    Public Overrides Function getSingle(ByVal Cursor As Integer) As Single
        'Single-Wert ermitteln
        Dim RetValue As Single
        Try
            RetValue = Me._Convert.ReadSingle(Cursor)
        Catch
            [Error].Raise(-2147221500, "", Me._ObjectName & ".getSByte", Cursor.ToString)
            RetValue = CType(0, Single)
        End Try
        Return RetValue
    End Function

    ''' <summary>
    ''' Reads an 8-byte IEEE double at the cursor in the current byte order and advances the cursor
    ''' by 8.
    ''' </summary>
    Public Overrides Function getDouble() As Double
        'Double-Wert ermitteln und den Kursor entsprechend weitersetzen
        Dim RetValue As Double
        Try
            RetValue = Me._Convert.ReadDouble(Me.mv_PositionCursor)
            mv_PositionCursor += 8
        Catch
            [Error].Raise(-2147221500, "", Me._ObjectName & ".getSByte", Me.mv_PositionCursor.ToString)
            Me.mv_PositionCursor = Me._Array.Length
            RetValue = CType(0, Double)
        End Try
        Return RetValue
    End Function

    Public Overrides Function getDouble(ByVal Cursor As Integer) As Double
        'Double-Wert ermitteln
        Dim RetValue As Double
        Try
            RetValue = Me._Convert.ReadDouble(Cursor)
        Catch
            [Error].Raise(-2147221500, "", Me._ObjectName & ".getSByte", Cursor.ToString)
            RetValue = CType(0, Double)
        End Try
        Return RetValue
    End Function


    ''' <summary>
    ''' Writes one byte at the cursor and advances it. An out-of-range cursor is reported and then
    ''' moved to the end.
    ''' </summary>
    Public Overrides Function setByte(ByVal Value As Byte) As Boolean
        'Set Byte
        Try
            'try setzen des neuen Value
            Me._Array(Me.mv_PositionCursor) = Value
            Me.mv_PositionCursor += 1
        Catch
            'Fehler im Array ist aufgetreten, EOF-cursor und abbruch
            [Error].Raise(-2147221500, "", Me._ObjectName & ".setByte", Me.mv_PositionCursor.ToString)
            Me.mv_PositionCursor = Me._Array.Length
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Writes one byte at an explicit offset. The cursor is not touched even on failure.
    ''' </summary>
    Public Overrides Function setByte(ByVal Cursor As Integer, ByVal Value As Byte) As Boolean
        'Set Byte
        Try
            Me._Array(Cursor) = Value
        Catch
            [Error].Raise(-2147221500, "", Me._ObjectName & ".setByte", Cursor.ToString)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' The range is checked before writing, so an out-of-range offset is reported rather than
    ''' passed on to the converter.
    ''' </summary>
    Public Overrides Function setSByte(ByVal Cursor As Integer, ByVal Value As SByte) As Boolean
        'Set SByte
        If Cursor > -1 And Cursor < Me._Array.Length Then
            'Keine Fehler in der Position des Pointers
            Me._Convert.WriteSByte(Cursor, Value)
            Return True
        End If

        'Fehler im Pointer
        [Error].Raise(-2147221500, "", Me._ObjectName & ".setSByte", Cursor.ToString)
        Return False
    End Function

    Public Overrides Function setSByte(ByVal Value As SByte) As Boolean
        'Set SByte
        If Me.mv_PositionCursor > -1 And Me.mv_PositionCursor < Me._Array.Length Then
            'Keine Fehler in der Position des Pointers
            Me._Convert.WriteSByte(Me.mv_PositionCursor, Value)
            Me.mv_PositionCursor += 1
            Return True
        End If

        'Fehler im Pointer
        [Error].Raise(-2147221500, "", Me._ObjectName & ".setSByte", Me.mv_PositionCursor.ToString)
        Me.mv_PositionCursor = Me._Array.Length
        Return False
    End Function

    ''' <summary>
    ''' The check cursor &lt; Length - 1 means that both bytes fit. With 4 bytes, cursor 2 is
    ''' accepted and cursor 3 is refused.
    ''' </summary>
    Public Overrides Function setUShort(ByVal Value As UShort) As Boolean
        'Set UShort
        If Me.mv_PositionCursor > -1 And Me.mv_PositionCursor < (Me._Array.Length - 1) Then
            ' The byte layout follows _Convert's order. For 0x1234, "II" writes 34 12 and "MM"
            ' writes 12 34.
            Me._Convert.WriteUShort(Me.mv_PositionCursor, Value)
            Me.mv_PositionCursor += 2
            Return True
        End If
        [Error].Raise(-2147221500, "", Me._ObjectName & ".setUShort", Me.mv_PositionCursor.ToString)
        Me.mv_PositionCursor = Me._Array.Length
        Return False
    End Function

    Public Overrides Function setUShort(ByVal Cursor As Integer, ByVal Value As UShort) As Boolean
        'Set UShort
        If Cursor > -1 And Cursor < (Me._Array.Length - 1) Then
            'Keine Fehler in der Position des Pointers
            Me._Convert.WriteUShort(Cursor, Value)
            Return True
        End If

        'Fehler im Pointer
        [Error].Raise(-2147221500, "", Me._ObjectName & ".setUShort", Cursor.ToString)
        Return False
    End Function

    Public Overrides Function setShort(ByVal Value As Short) As Boolean
        'Set Short
        If Me.mv_PositionCursor > -1 And Me.mv_PositionCursor < (Me._Array.Length - 1) Then
            Me._Convert.WriteShort(Me.mv_PositionCursor, Value)
            Me.mv_PositionCursor += 2
            Return True
        End If
        [Error].Raise(-2147221500, "", Me._ObjectName & ".setShort", Me.mv_PositionCursor.ToString)
        Me.mv_PositionCursor = Me._Array.Length
        Return False
    End Function

    Public Overrides Function setShort(ByVal Cursor As Integer, ByVal Value As Short) As Boolean
        'Set Short
        If Cursor > -1 And Cursor < (Me._Array.Length - 1) Then
            Me._Convert.WriteShort(Cursor, Value)
            Return True
        End If

        'Fehler im Pointer
        [Error].Raise(-2147221500, "", Me._ObjectName & ".setShort", Cursor.ToString)
        Return False
    End Function

    ''' <summary>
    ''' The check cursor &lt; Length - 3 means that all 4 bytes fit. With 8 bytes, the highest
    ''' accepted start is 4.
    ''' </summary>
    Public Overrides Function setUInteger(ByVal Value As UInteger) As Boolean
        'Set UInteger
        If Me.mv_PositionCursor > -1 And Me.mv_PositionCursor < (Me._Array.Length - 3) Then
            Me._Convert.WriteUInteger(Me.mv_PositionCursor, Value)
            Me.mv_PositionCursor += 4
            Return True
        End If
        [Error].Raise(-2147221500, "", Me._ObjectName & ".setUInteger", Me.mv_PositionCursor.ToString)
        Me.mv_PositionCursor = Me._Array.Length
        Return False
    End Function

    Public Overrides Function setUInteger(ByVal Cursor As Integer, ByVal Value As UInteger) As Boolean
        'Set UInteger
        If Cursor > -1 And Cursor < (Me._Array.Length - 3) Then
            Me._Convert.WriteUInteger(Cursor, Value)
            Return True
        End If

        'Fehler im Pointer
        [Error].Raise(-2147221500, "", Me._ObjectName & ".setUInteger", Cursor.ToString)
        Return False
    End Function

    Public Overrides Function setInteger(ByVal Value As Integer) As Boolean
        'Set Integer
        If Me.mv_PositionCursor > -1 And Me.mv_PositionCursor < (Me._Array.Length - 3) Then
            Me._Convert.WriteInteger(Me.mv_PositionCursor, Value)
            Me.mv_PositionCursor += 4
            Return True
        End If
        [Error].Raise(-2147221500, "", Me._ObjectName & ".setInteger", Me.mv_PositionCursor.ToString)
        Me.mv_PositionCursor = Me._Array.Length
        Return False
    End Function

    Public Overrides Function setInteger(ByVal Cursor As Integer, ByVal Value As Integer) As Boolean
        'Set Integer
        If Cursor > -1 And Cursor < (Me._Array.Length - 3) Then
            Me._Convert.WriteInteger(Cursor, Value)
            Return True
        End If

        'Fehler im Pointer
        [Error].Raise(-2147221500, "", Me._ObjectName & ".setInteger", Cursor.ToString)
        Return False
    End Function

    Public Overrides Function setSingle(ByVal Value As Single) As Boolean
        'Set Single
        If Me.mv_PositionCursor > -1 And Me.mv_PositionCursor < (Me._Array.Length - 3) Then
            Me._Convert.WriteSingle(Me.mv_PositionCursor, Value)
            Me.mv_PositionCursor += 4
            Return True
        End If
        [Error].Raise(-2147221500, "", Me._ObjectName & ".setSingle", Me.mv_PositionCursor.ToString)
        Me.mv_PositionCursor = Me._Array.Length
        Return False
    End Function

    Public Overrides Function setSingle(ByVal Cursor As Integer, ByVal Value As Single) As Boolean
        'Set Single
        If Cursor > -1 And Cursor < (Me._Array.Length - 3) Then
            Me._Convert.WriteSingle(Cursor, Value)
            Return True
        End If

        'Fehler im Pointer
        [Error].Raise(-2147221500, "", Me._ObjectName & ".setSingle", Cursor.ToString)
        Return False
    End Function

    ''' <summary>
    ''' The check cursor &lt; Length - 7 means that all 8 bytes fit. An array shorter than 8 bytes
    ''' refuses every start.
    ''' </summary>
    Public Overrides Function setDouble(ByVal Value As Double) As Boolean
        'Set Double
        If Me.mv_PositionCursor > -1 And Me.mv_PositionCursor < (Me._Array.Length - 7) Then
            Me._Convert.WriteDouble(Me.mv_PositionCursor, Value)
            Me.mv_PositionCursor += 8
            Return True
        End If
        [Error].Raise(-2147221500, "", Me._ObjectName & ".setDouble", Me.mv_PositionCursor.ToString)
        Me.mv_PositionCursor = Me._Array.Length
        Return False
    End Function

    Public Overrides Function setDouble(ByVal Cursor As Integer, ByVal Value As Double) As Boolean
        'Set Double
        If Cursor > -1 And Cursor < (Me._Array.Length - 7) Then
            Me._Convert.WriteDouble(Cursor, Value)
            Return True
        End If

        'Fehler im Pointer
        [Error].Raise(-2147221500, "", Me._ObjectName & ".setDouble", Cursor.ToString)
        Return False
    End Function

    ''' <summary>
    ''' Encodes the whole string with _TextConvert and writes it at the cursor, overwriting bytes
    ''' without growing the array, then advances the cursor by the byte count.
    ''' </summary>
    Public Overrides Function setString(ByVal strValue As String) As Boolean
        'Schreiben der Zeichenfolge an der Cursorposition
        Try
            'Testen ob Text vorhanden ist.
            If String.IsNullOrEmpty(strValue) = True Then Return False

            'In Buffer konvertieren
            Dim Buffer() As Byte = Me._TextConvert.GetBytes(strValue)

            'Schreibprüfung
            If (Me.mv_PositionCursor + Buffer.Length - 1) >= Me._Array.Length Then
                'Kann nicht geschrieben werden, daher Abbruch.
                [Error].Raise(-2147221500, "", Me._ObjectName & ".setString", (Me.mv_PositionCursor.ToString & ";" & strValue.Length.ToString))
                ' For 10 bytes with the cursor at 8, a 3-byte encoding is refused since 8 + 3 - 1
                ' = 10, while a 2-byte encoding fits.
                Buffer = Nothing
                Return False
            End If

            'Daten kopieren und Cursor der Länge entsprechend erhöhen
            Me._Array.CopyFrom(Me.mv_PositionCursor, Buffer)
            ' The cursor moves by encoded bytes, not characters.
            Me.mv_PositionCursor += Buffer.Length

            Buffer = Nothing
            Return True
        Catch
            [Error].Raise(-2147221500, "", Me._ObjectName & ".setString", Me.mv_PositionCursor.ToString & ";" & strValue.Length.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes the first StringLength characters, encoded, at an explicit offset. It overwrites
    ''' bytes, never grows the array and leaves the cursor unchanged.
    ''' </summary>
    Public Overrides Function setString(ByVal Cursor As Integer, ByVal strValue As String, Optional ByVal StringLength As Integer = -1) As Boolean
        'Schreiben der Zeichenfolge an der angegebenen Position
        Dim Buff() As Byte = Nothing

        Try
            'Testen ob Text vorhanden ist.
            If String.IsNullOrEmpty(strValue) = True Then Return False

            'Länge des Puffers feststellen und bei falscher Eingabe reduzieren
            If StringLength = -1 Then
                ' StringLength counts characters. -1, or a value larger than the string, means the
                ' whole string.
                StringLength = strValue.Length
            ElseIf StringLength > strValue.Length Then
                StringLength = strValue.Length
            End If

            'Zeichenfolge konvertieren
            ReDim Buff(Me._TextConvert.GetByteCount(strValue.Substring(0, StringLength)) - 1)

            'Schreibprüfung
            If (Cursor + Buff.Length - 1) >= Me._Array.Length Then
                'Kann nicht geschrieben werden, daher Abbruch.
                [Error].Raise(-2147221500, "", Me._ObjectName & ".setString", (Me.mv_PositionCursor.ToString & ";" & StringLength.ToString))
                ' The whole write is refused if the encoded bytes would run past the end. The
                ' buffer was sized with GetByteCount, so the check matches what GetBytes fills.
                Buff = Nothing
                Return False
            End If

            'Konvertierung der Zeichenfolge in einem der definierten Character-Sätze 
            Me._TextConvert.GetBytes(strValue, 0, StringLength, Buff, 0)

            'Schreiben der Bytefolge an die Position
            Me._Array.CopyFrom(Cursor, Buff)
            Return True
        Catch ex As Exception
            [Error].Raise(-2147221500, "", Me._ObjectName & ".setString", Cursor.ToString & ";" & strValue.Length.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Finds the first byte equal to the low 8 bits of Search from Cursor onward. It returns its
    ''' offset, or -1 from ByteArray.IndexOf when there is none.
    ''' </summary>
    Public Overrides Function IndexOf(ByVal Search As Char, ByVal Cursor As Integer) As Integer
        'Suche eines Bytes
        If Cursor < 0 Then Cursor = 0
        If Cursor < Me._Array.Length Then
            ' The And 255 mask means that characters above U+00FF are searched for by their low
            ' byte.
            Return Me._Array.IndexOf(CByte(AscW(Search) And 255), Cursor)
        Else
            'Kursor kann nicht vorhanden sein
            [Error].Raise(-2147221500, "", Me._ObjectName & ".IndexOf", Cursor.ToString)
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Last-occurrence search for the low byte of Search, starting from Cursor. A Cursor at or past
    ''' the end is reported and gives -1.
    ''' </summary>
    Public Overrides Function LastIndexOf(ByVal Search As Char, ByVal Cursor As Integer) As Integer
        'Suche nach letzen Vorkommen eines Bytes
        If Cursor < 0 Then Cursor = 0
        If Cursor < Me._Array.Length Then
            Return Me._Array.LastIndexOf(CByte(AscW(Search) And 255), Cursor)
        Else
            'Kursor kann nicht vorhanden sein 
            [Error].Raise(-2147221500, "", Me._ObjectName & ".LastIndexOf", Cursor.ToString)
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Finds the first offset from Cursor onward where the whole pattern matches. Despite its name,
    ''' Length is the last start offset tried, not a count.
    ''' </summary>
    Public Overrides Function SearchPattern(ByVal Cursor As Integer, ByVal Length As Integer, ByVal bufferPattern() As Byte) As Integer
        'Durchsuchen eines Binary-Streams nach einem Pattern
        'Return: Position des Pattern oder -1(kein Pattern gefunden)
        Dim SameByte As Boolean = False

        If Cursor = -1 Then Cursor = 0
        ' By default every start up to the last byte is tried.
        If Length = -1 Then Length = Me._Array.Length - 1

        '## Suchen der ersten Stelle an dem Sequenzfolge vorhanden ist
        For goCursor As Integer = Cursor To Length
            If Me._Array(goCursor) = bufferPattern(0) Then
                ' A start is only compared when the full pattern fits before the end. With 10
                ' bytes and a 3-byte pattern, start 8 is skipped.
                If goCursor + bufferPattern.Length <= Me._Array.Length Then
                    '## Prüfung testen ob komplete SequenzFolge vorhanden ist
                    SameByte = True
                    ' A one-byte pattern has no further bytes to compare, so the first matching
                    ' byte is the result.
                    For inCursor As Integer = 1 To UBound(bufferPattern)
                        If Me._Array(goCursor + inCursor) = bufferPattern(inCursor) Then
                            'Same Bytes, Enter next cycle.
                            SameByte = True
                        Else
                            'No Same Bytes, leave cycle and search for next byte
                            SameByte = False
                            Exit For
                        End If
                    Next inCursor

                    'Testen ob die SequenzFolge vorhanden 
                    If SameByte = True Then
                        'Same Byte Sequenz Found
                        bufferPattern = Nothing
                        Return goCursor
                    End If
                End If
            End If
        Next goCursor

        '## Return: no pattern found
        bufferPattern = Nothing
        Return -1
    End Function

    ''' <summary>
    ''' Scans backward from Length down to Cursor and returns the highest start where the whole
    ''' pattern matches, or -1.
    ''' </summary>
    Public Overrides Function SearchPatternRev(ByVal Cursor As Integer, ByVal Length As Integer, ByVal bufferPattern() As Byte) As Integer
        'Rückwärtssuche einer Pattern Sequenz
        Dim SameByte As Boolean = False

        If Cursor = -1 Then Cursor = 0
        If Length = -1 Then Length = Me._Array.Length - 1
        ' A Length past the end is clamped to the last index, so the scan never indexes outside
        ' the array.
        If Length >= Me._Array.Length Then Length = Me._Array.Length - 1

        '## Suchen der letzten Stelle an dem Sequenzfolge vorhanden ist
        For goCursor As Integer = Length To Cursor Step -1
            ' The first pattern byte is compared first, and the rest only when it matches.
            If Me._Array(goCursor) = bufferPattern(0) Then
                ' As in the forward search, starts too close to the end for the whole pattern are
                ' skipped.
                If goCursor + bufferPattern.Length <= Me._Array.Length Then
                    '## Prüfung testen ob komplete SequenzFolge vorhanden ist
                    SameByte = True
                    For inCursor As Integer = 1 To bufferPattern.GetUpperBound(0)
                        If Me._Array(goCursor + inCursor) = bufferPattern(inCursor) Then
                            'Same Bytes, Enter next cycle.
                        Else
                            'No Same Bytes, leave cycle and search for next byte
                            SameByte = False
                            Exit For
                        End If
                    Next inCursor

                    'Testen ob die SequenzFolge vorhanden ist.
                    If SameByte = True Then
                        'Same Byte Sequenz Found
                        Return goCursor
                    End If
                End If
            End If
        Next goCursor

        '## Return: no pattern found
        Return -1
    End Function

    'Rückgabe der gesamten Datei als ByteArray
    Public Overrides Function toArray() As Byte()
        ' A Length of 0 declares an empty array, so an empty instance returns zero bytes.
        Dim bufArr((Me._Array.Length) - 1) As Byte

        Me._Array.CopyTo(bufArr)
        ' The Return value is taken before Finally runs, so clearing the local does not affect the
        ' array handed back.
        Try
            Return bufArr
        Finally
            bufArr = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Hands out ByteArray.Stream as a stream view of the contents.
    ''' </summary>
    Public Overrides Function Stream() As System.IO.Stream
        Return Me._Array.Stream
    End Function

    ''' <summary>
    ''' MD5 digest over the bytes read from ByteArray.Stream. Empty content gives an empty array
    ''' instead of the digest of zero bytes.
    ''' </summary>
    Public Overrides Function MD5() As Byte()
        ' A missing array is treated the same as empty content.
        If Me._Array Is Nothing OrElse Me._Array.Length = 0 Then Return New Byte() {}
        Using hashProvider As New System.Security.Cryptography.MD5CryptoServiceProvider
            Using str As System.IO.Stream = Me._Array.Stream
                Return hashProvider.ComputeHash(str)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Same digest as MD5, formatted by Binary.ConvertByteArray2HexString. Empty content gives "".
    ''' </summary>
    Public Overrides Function MD5String() As String
        If Me._Array Is Nothing OrElse Me._Array.Length = 0 Then Return ""
        Using hashProvider As New System.Security.Cryptography.MD5CryptoServiceProvider
            Using str As System.IO.Stream = Me._Array.Stream
                Return Binary.ConvertByteArray2HexString(hashProvider.ComputeHash(str))
            End Using
        End Using
    End Function
#End Region


#Region "Compare"
    ''' <summary>
    ''' Orders by length first and then by the first differing byte, compared as an unsigned value.
    ''' Nothing counts as smaller than any instance.
    ''' </summary>
    Public Overrides Function CompareTo(ByVal toBinary As Binary) As Integer
        ' For example, {5} against {1, 2} gives -1, because the other binary is longer, before any
        ' byte is looked at.
        If toBinary Is Nothing Then Return 1

        'Testen der Länge 1
        If toBinary.Count < Me._Array.Length Then Return 1

        'Testen der Länge 2
        If toBinary.Count > Me._Array.Length Then Return -1

        'Testen der Länge 0
        If toBinary.Count = 0 Then
            ' Two empty binaries are equal. The loop below would also give 0 for them.
            If Me._Array.Length = 0 Then Return 0
        End If

        '==============================
        'Nachfolgend gleich lange Bytefolgen

        Dim buf1 As Byte
        Dim buf2 As Byte
        ' Bytes of the other binary are fetched one at a time through getByte, so any Binary
        ' subtype can be compared.
        For amplitudengang As Integer = 0 To Me._Array.Length - 1
            buf1 = Me._Array(amplitudengang)
            buf2 = toBinary.getByte(amplitudengang)
            If buf1 = buf2 Then Continue For

            ' {1, 2} against {1, 3} gives -1 at index 1.
            If buf1 > buf2 Then Return 1
            If buf1 < buf2 Then Return -1
        Next amplitudengang

        'Beide Abschnitte sind gleich lang und inhaltgleich
        Return 0
    End Function

    ''' <summary>
    ''' Lists the differences as text lines, one per differing byte within the common length,
    ''' followed by a line with both lengths when they differ.
    ''' </summary>
    Public Overrides Function CompareToWithList(ByVal toBinary As Binary) As String
        Dim sb As New Text.StringBuilder
        ' A Nothing argument gives a single empty line.
        If toBinary Is Nothing Then
            sb.AppendLine()
            Return sb.ToString
        End If

        'Unterschiede heraus finden
        Dim len As Integer = System.Math.Min(Me._Array.Length - 1, toBinary.Count - 1)
        Dim buf1 As Byte
        Dim buf2 As Byte
        ' The loop covers the shorter length, so bytes beyond it appear only in the length line.
        For goCursor As Integer = 0 To len
            buf1 = Me._Array(goCursor)
            buf2 = toBinary.getByte(goCursor)
            If buf1 <> buf2 Then
                ' Each line reads "index;mine,theirs". For example, byte 3 being 10 here and 12
                ' there gives "3;10,12".
                sb.AppendLine(goCursor.ToString & ";" & buf1.ToString & "," & buf2)
            End If
        Next

        'Unterschiedliche Längen melden
        If Me._Array.Length > toBinary.Count Then
            ' The length line has the form "mine,theirs(", with this instance's length first.
            sb.AppendLine(Me._Array.Length.ToString & "," & toBinary.Count & "(")
        End If

        If Me._Array.Length < toBinary.Count Then
            sb.AppendLine(Me._Array.Length.ToString & "," & toBinary.Count & "(")
        End If
        Return sb.ToString
    End Function
#End Region

#Region "IDisposable Support"
    ''' <summary>
    ''' Marks that Dispose has run. It is exposed through IsDisposed.
    ''' </summary>
    Private disposedValue As Boolean ' So ermitteln Sie überflüssige Aufrufe

    Public ReadOnly Property IsDisposed() As Boolean
        Get
            Return Me.disposedValue
        End Get
    End Property

    ''' <summary>
    ''' The backing array is released only when disposing is True. The flag is set on every call, so
    ''' a later Dispose(True) after Dispose(False) no longer releases the array.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If Not Me._Array Is Nothing Then
                    Me._Array.Dispose()
                End If
            End If
        End If
        ' Setting the flag after the check makes every later call a no-op.
        Me.disposedValue = True
    End Sub


    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Releases the ByteArray and tells the GC that no finalizer call is needed for this
        ' instance.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class

End Namespace
