Imports System.IO
Imports System.Runtime.CompilerServices

Namespace RenraRia.DataBase.dBASE

    ''' <summary>
    ''' Table of a dBASE file (*.dbf): a header, the field descriptors and the records,
    ''' each record starts with its deleted flag ("*" = deleted).
    ''' The records are read on demand from the file (or from memory, see the constructor) and
    ''' written back through <see cref="Record.Flush"/>.
    ''' </summary>
    Public Class dBASETable
        Inherits Table
        Implements IDisposable

        ''' <summary>
        ''' The fixed header and every field descriptor take 32 bytes each, so descriptors are read
        ''' at offsets 32, 64, 96 and so on until the terminator byte or the header length is
        ''' reached.
        ''' </summary>
        Protected Const HeaderSize As Integer = 32
        Protected Const DescriptorSize As Integer = 32
        Protected Const HeaderEnd As Byte = &HD
        Protected Const FileEnd As Byte = &H1A
        Protected Const DeletedFlag As Byte = &H2A
        ''' <summary>
        ''' ValidFlag is also used to fill new records, so a fresh record is live and every one of
        ''' its fields holds blanks.
        ''' </summary>
        Protected Const ValidFlag As Byte = &H20

        Protected _FileName As String
        Protected _IsReadOnly As Boolean
        Protected _KeepOpen As Boolean
        ''' <summary>
        ''' _Stream is set only in KeepOpen mode; every file access pairs OpenStream with
        ''' ReleaseStream in Try/Finally, and ReleaseStream closes any stream that is not this one.
        ''' </summary>
        Protected _Stream As FileStream
        ''' <summary>
        ''' When set, holds the record bytes back to back without the header: record n occupies
        ''' bytes n * _RecordLength up to (n + 1) * _RecordLength - 1.
        ''' </summary>
        Protected _Cache() As Byte
        ''' <summary>
        ''' Whole header including the field descriptors; WriteRecordCount keeps its count bytes in
        ''' step with the file, and CreateEmptyTable copies it.
        ''' </summary>
        Protected _Header() As Byte
        Protected _Version As Byte
        ''' <summary>
        ''' Grows when WriteRaw writes at or past the current end.
        ''' </summary>
        Protected _RecordCount As Long
        Protected _HeaderLength As Integer
        Protected _RecordLength As Integer
        Protected _CodeLevel As Integer = 0
        Protected _Disposed As Boolean = False

        ''' <summary>
        ''' Raw data of the handed out records, so that a flushed record can be written back.
        ''' </summary>
        Protected _RawData As New ConditionalWeakTable(Of Record, Byte())

        ''' <summary>
        ''' Opens a dBASE file.
        ''' </summary>
        ''' <param name="FileName">Path of the *.dbf file.</param>
        ''' <param name="ReadOnly">True: the records cannot be changed.</param>
        ''' <param name="KeepOpen">True: the file stays open until <see cref="CloseHandle"/> or <see cref="Dispose"/>; False: it is opened for every access.</param>
        ''' <param name="ReadAll">True: all records are read into memory at once.</param>
        Public Sub New(ByVal FileName As String, ByVal [ReadOnly] As Boolean, ByVal KeepOpen As Boolean, ByVal ReadAll As Boolean)
            _FileName = FileName
            _IsReadOnly = [ReadOnly]
            _KeepOpen = KeepOpen

            ' In KeepOpen mode this stream is stored, and ReleaseStream then leaves it open for
            ' later reads.
            Dim s As FileStream = OpenStream()
            Try
                ReadHeader(s)
                If ReadAll Then
                    ' For 100 records of 50 bytes the cache is 5000 bytes, read in one go from the
                    ' first record on; CInt throws OverflowException if the product exceeds the
                    ' Integer range.
                    ReDim _Cache(CInt(_RecordCount * _RecordLength) - 1)
                    s.Position = _HeaderLength
                    ReadFully(s, _Cache, 0, _Cache.Length)
                End If
            Finally
                ReleaseStream(s)
            End Try
        End Sub

#Region "File"

        Protected Function OpenStream() As FileStream
            ' Checked first, so every file access after Dispose throws ObjectDisposedException.
            If _Disposed Then Throw New ObjectDisposedException(Name)
            If _Stream IsNot Nothing Then Return _Stream
            Dim s As FileStream
            ' Read-only opens let other processes read and write the file; writable opens let
            ' others only read it.
            If _IsReadOnly Then
                s = New FileStream(_FileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            Else
                s = New FileStream(_FileName, FileMode.Open, FileAccess.ReadWrite, FileShare.Read)
            End If
            If _KeepOpen Then _Stream = s
            Return s
        End Function

        Protected Sub ReleaseStream(ByVal s As FileStream)
            ' A kept stream survives until CloseHandle; streams opened per access are closed here.
            If s IsNot _Stream Then s.Close()
        End Sub

        ''' <summary>
        ''' Stream.Read may return fewer bytes than asked, so this loops until Count bytes are in
        ''' and throws EndOfStreamException if the file ends first, as with a truncated record.
        ''' </summary>
        Protected Shared Sub ReadFully(ByVal s As Stream, ByVal Buffer() As Byte, ByVal Offset As Integer, ByVal Count As Integer)
            Do While Count > 0
                Dim Read As Integer = s.Read(Buffer, Offset, Count)
                If Read <= 0 Then Throw New EndOfStreamException()
                Offset += Read
                Count -= Read
            Loop
        End Sub

        ''' <summary>
        ''' Reads the header and the field descriptors.
        ''' </summary>
        Protected Sub ReadHeader(ByVal s As Stream)
            ' Only the fixed part is read first, to learn the header length; the whole header is
            ' then read again from offset 0 into _Header.
            Dim Head(HeaderSize - 1) As Byte
            s.Position = 0
            ReadFully(s, Head, 0, HeaderSize)
            _Version = Head(0)
            ' Record count is the unsigned 32-bit value at bytes 4 to 7, header length the 16-bit
            ' value at 8 and 9, record length the 16-bit value at 10 and 11.
            _RecordCount = BitConverter.ToUInt32(Head, 4)
            _HeaderLength = BitConverter.ToUInt16(Head, 8)
            _RecordLength = BitConverter.ToUInt16(Head, 10)

            ' With two fields the header length is 32 + 2 * 32 + 1 = 97 bytes, the last byte being
            ' the terminator.
            ReDim _Header(_HeaderLength - 1)
            s.Position = 0
            ReadFully(s, _Header, 0, _HeaderLength)

            ' Other values of byte 29 leave the field set's current encoding unchanged; 437, 850
            ' and 1252 are Windows code page numbers.
            Select Case Head(29) ' language driver
                Case &H1 : _FieldSet.SetTextEncoding(Text.Encoding.GetEncoding(437))
                Case &H2 : _FieldSet.SetTextEncoding(Text.Encoding.GetEncoding(850))
                Case &H3, &H57 : _FieldSet.SetTextEncoding(Text.Encoding.GetEncoding(1252))
            End Select

            ' Cleared before the descriptors are added, so reading a header again does not
            ' duplicate fields.
            _FieldSet.Clear()
            ' Each field's offset is the sum of the lengths before it: fields of 10 and 8 bytes
            ' start at 1 and 11.
            Dim Offset As Integer = 1 ' behind the deleted flag
            Dim Pos As Integer = HeaderSize
            ' Stops at the terminator byte or when a full 32-byte descriptor no longer fits inside
            ' the header length.
            Do While Pos + DescriptorSize <= _HeaderLength AndAlso _Header(Pos) <> HeaderEnd
                ' Names take up to 11 bytes and end at the first zero; with no zero in those bytes
                ' IndexOf gives -1, the difference is negative and all 11 bytes are used.
                Dim NameLength As Integer = Array.IndexOf(_Header, CByte(0), Pos, 11) - Pos
                If NameLength < 0 Then NameLength = 11
                Dim FieldName As String = Text.Encoding.ASCII.GetString(_Header, Pos, NameLength)
                ' Descriptor byte 11 is the type letter, byte 16 the length and byte 17 the
                ' decimal count.
                Dim Field As New dBASEField(FieldName, ChrW(_Header(Pos + 11)), Offset, _Header(Pos + 16), _Header(Pos + 17), _FieldSet)
                _FieldSet.AddRAW(Field)
                Offset += Field.BinaryLength
                Pos += DescriptorSize
            Loop
        End Sub

        ''' <summary>
        ''' Writes the record count into the header.
        ''' </summary>
        Protected Sub WriteRecordCount(ByVal s As Stream)
            ' Written both into _Header and into the file at offset 4, so the two stay equal;
            ' CUInt throws OverflowException for counts beyond the UInt32 range.
            Dim Count() As Byte = BitConverter.GetBytes(CUInt(_RecordCount))
            Array.Copy(Count, 0, _Header, 4, 4)
            s.Position = 4
            s.Write(Count, 0, 4)
        End Sub

        Protected Function ReadRaw(ByVal Position As Long) As Byte()
            Dim Raw(_RecordLength - 1) As Byte
            ' The cache serves a record only if it lies wholly inside: with 50-byte records and a
            ' 5000-byte cache, position 99 comes from memory and position 100 from the file.
            If _Cache IsNot Nothing AndAlso (Position + 1) * _RecordLength <= _Cache.Length Then
                Array.Copy(_Cache, CInt(Position * _RecordLength), Raw, 0, _RecordLength)
                Return Raw
            End If
            Dim s As FileStream = OpenStream()
            Try
                ' File offset is header length plus position times record length: 97 + 3 * 50 =
                ' 247.
                s.Position = _HeaderLength + Position * _RecordLength
                ReadFully(s, Raw, 0, _RecordLength)
            Finally
                ReleaseStream(s)
            End Try
            Return Raw
        End Function

        Protected Sub WriteRaw(ByVal Position As Long, ByVal Raw() As Byte)
            ' Checked before any stream is opened, so a read-only table never touches the file
            ' here.
            If _IsReadOnly Then Throw New dBASENativeException(Name, DataBaseException.ExceptionType.Table_Locked, Me, _FileName, "dBASETable.Write")
            Dim s As FileStream = OpenStream()
            Try
                s.Position = _HeaderLength + Position * _RecordLength
                s.Write(Raw, 0, _RecordLength)
                ' Writing at or past the count makes this record the last: the count becomes
                ' Position + 1, the end marker goes directly after it and the header count is
                ' rewritten.
                If Position >= _RecordCount Then
                    _RecordCount = Position + 1
                    s.WriteByte(FileEnd)
                    WriteRecordCount(s)
                End If
                s.Flush()
            Finally
                ReleaseStream(s)
            End Try
            ' The cache mirrors every write so ReadRaw returns the new bytes; it is grown with
            ' ReDim Preserve when a record is appended.
            If _Cache IsNot Nothing Then
                If (Position + 1) * _RecordLength > _Cache.Length Then ReDim Preserve _Cache(CInt((Position + 1) * _RecordLength) - 1)
                Array.Copy(Raw, 0, _Cache, CInt(Position * _RecordLength), _RecordLength)
            End If
        End Sub

        ''' <summary>
        ''' Name of the dBASE version of the file.
        ''' </summary>
        Public Function Version() As String
            ' Taken from header byte 0; unknown values fall to the last case and are shown in
            ' two-digit hex, so &H05 gives "dBASE 05".
            Select Case _Version
                Case &H3 : Return "dBASE III"
                Case &H83 : Return "dBASE III+memo"
                Case &H4 : Return "dBASE IV"
                Case &H8B : Return "dBASE IV+memo"
                Case &H30, &H31 : Return "Visual FoxPro"
                Case Else : Return "dBASE " & _Version.ToString("X2")
            End Select
        End Function

        Public ReadOnly Property FileName As String
            Get
                Return _FileName
            End Get
        End Property

#End Region

#Region "Overrides"

        Public Overrides Function Clone() As Table
            ' The clone opens the file afresh with the same options; with a cache it reads all
            ' records from the file again.
            Return New dBASETable(_FileName, _IsReadOnly, _KeepOpen, _Cache IsNot Nothing)
        End Function

        ''' <summary>
        ''' Creates an empty dBASE file with the structure of this table.
        ''' </summary>
        ''' <param name="sName">Path of the new file.</param>
        Public Overrides Function CreateEmptyTable(ByVal sName As String) As Boolean
            ' Returns False instead of overwriting an existing file or accepting an empty path.
            If String.IsNullOrEmpty(sName) OrElse IO.File.Exists(sName) Then Return False
            Dim Head() As Byte = DirectCast(_Header.Clone(), Byte())
            ' Bytes 4 to 7 hold the record count, so the new file gets the same descriptors and
            ' zero records, followed only by the end marker.
            Array.Clear(Head, 4, 4)
            Try
                ' CreateNew throws IOException if the file appears after the check, reported as
                ' False; UnauthorizedAccessException is not an IOException and propagates.
                Using s As New FileStream(sName, FileMode.CreateNew, FileAccess.Write)
                    s.Write(Head, 0, Head.Length)
                    s.WriteByte(FileEnd)
                End Using
                Return True
            Catch ex As IOException
                Return False
            End Try
        End Function

        Public Overrides Property CanChangeStructure As Boolean
            Get
                Return False
            End Get
            Set(value As Boolean)
            End Set
        End Property

        Public Overrides Property IsReadOnly As Boolean
            Get
                Return _IsReadOnly
            End Get
            Set(value As Boolean)
                ' Closing the kept stream makes the next OpenStream reopen with the access and
                ' sharing of the new mode.
                If value = _IsReadOnly Then Exit Property
                CloseHandle()
                _IsReadOnly = value
            End Set
        End Property

        Public Overrides Function ValidateField(fld As Field) As Boolean
            ' dBASE field names here are limited to 10 characters.
            Return TypeOf fld Is dBASEField AndAlso Not String.IsNullOrEmpty(fld.Name) AndAlso fld.Name.Length <= 10
        End Function

        Public Overrides ReadOnly Property Name As String
            Get
                ' Also used as the table name in exception messages.
                Return IO.Path.GetFileNameWithoutExtension(_FileName)
            End Get
        End Property

        Public Overrides ReadOnly Property RecordCount As Long
            Get
                Return _RecordCount
            End Get
        End Property

        Default Public Overrides Property Record(iIndex As Long) As Record
            Get
                ' Out-of-range indexes return Nothing instead of throwing.
                If iIndex < 0 OrElse iIndex >= _RecordCount Then Return Nothing
                Dim Raw() As Byte = ReadRaw(iIndex)
                Dim R As New dBASERecord(_FieldSet, Raw, iIndex, Raw(0) = DeletedFlag)
                ' Each get creates a new record object, so Add never meets a duplicate key; the
                ' weak table keeps the buffer only while the record object lives.
                _RawData.Add(R, Raw)
                Return R
            End Get
            Set(value As Record)
                Dim Raw() As Byte = Nothing
                ' Only records handed out by this table can be stored, others are ignored without
                ' error; the bytes written are the buffer registered for the record.
                If value Is Nothing OrElse Not _RawData.TryGetValue(value, Raw) Then Exit Property
                ' A negative index means the record's own position.
                If iIndex < 0 Then iIndex = value.Position
                WriteRaw(iIndex, Raw)
            End Set
        End Property

        Public Overrides Function RecordAdd() As Record
            Dim Raw(_RecordLength - 1) As Byte
            For i As Integer = 0 To Raw.GetUpperBound(0) : Raw(i) = ValidFlag : Next
            ' Appended at the current count; WriteRaw raises the count by one.
            Dim Position As Long = _RecordCount
            WriteRaw(Position, Raw)
            Dim R As New dBASERecord(_FieldSet, Raw, Position)
            _RawData.Add(R, Raw)
            Return R
        End Function

        Public Overrides Function RecordAdd(ParamArray values() As Object) As Long
            Dim R As Record = RecordAdd()
            ' Immediate flushing is switched off while the values are set and restored in Finally
            ' even if an assignment throws; R.Flush then runs once after all values are in.
            Dim Flush As Boolean = _FieldSet.FlushImmediatly
            _FieldSet.FlushImmediatly = False
            Try
                ' Values beyond the field count are ignored and missing ones leave their fields
                ' blank: 3 fields and 5 values set indexes 0 to 2; an empty array gives an upper
                ' bound of -1 and sets nothing.
                For i As Integer = 0 To Math.Min(values.GetUpperBound(0), _FieldSet.Count - 1)
                    R(i) = values(i)
                Next
            Finally
                _FieldSet.FlushImmediatly = Flush
            End Try
            R.Flush()
            ' Equals the record count before the call.
            Return R.Position
        End Function

        Public Overrides Sub SyncDeletedFlag(record As Record)
            Dim Raw() As Byte = Nothing
            If record Is Nothing OrElse Not _RawData.TryGetValue(record, Raw) Then Exit Sub
            ' Changes only the in-memory buffer; the file changes when that buffer is written
            ' through the Record setter.
            Raw(0) = If(record.IsDeleted, DeletedFlag, ValidFlag)
        End Sub

        Public Overrides Function CanEncryption() As Boolean
            Return False
        End Function

        Public Overrides WriteOnly Property Key As System.Security.SecureString
            Set(value As System.Security.SecureString)
                Throw New NotSupportedException(My.Resources.MsgNotSupported)
            End Set
        End Property

        Public Overrides Sub CloseHandle()
            If _Stream Is Nothing Then Exit Sub
            _Stream.Close()
            _Stream = Nothing
        End Sub

        Public Overrides Sub ReOpenHandle()
            ' Without KeepOpen nothing is reopened, since every access opens its own stream.
            If _KeepOpen Then OpenStream()
        End Sub

        Public Overrides Property CodeLevel As Integer
            Get
                Return _CodeLevel
            End Get
            Set(value As Integer)
                _CodeLevel = value
            End Set
        End Property

#End Region

#Region "IDisposable"

        Public Overrides ReadOnly Property IsDisposed As Boolean
            Get
                Return _Disposed
            End Get
        End Property

        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' Runs once; a second Dispose does nothing.
            If Not _Disposed Then
                CloseHandle()
                _Cache = Nothing
                _Disposed = True
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

        ''' <summary>
        ''' A field of a dBASE record: C (character), N/F (number), D (date YYYYMMDD), L (logical), others as text.
        ''' </summary>
        Public Class dBASEField
            Inherits Field

            Protected _Type As Char
            Protected _Offset As Integer
            Protected _Decimals As Integer

            Public Sub New(ByVal Name As String, ByVal Type As Char, ByVal Offset As Integer, ByVal Length As Integer, ByVal Decimals As Integer, ByVal FieldSet As FieldSet)
                MyBase.New(FieldSet)
                _Name = Name
                ' Upper-cased so a lower-case type letter in a descriptor matches the cases in
                ' Read, Write and ValueType.
                _Type = Char.ToUpperInvariant(Type)
                ' Counted from the start of the record, including the deleted flag byte.
                _Offset = Offset
                _Length = Length
                _Decimals = Decimals
            End Sub

            Public ReadOnly Property Decimals As Integer
                Get
                    Return _Decimals
                End Get
            End Property

            Public Overrides Function Clone() As Field
                Return Clone(_FieldSet)
            End Function

            Public Overrides Function Clone(ByVal FieldSet As FieldSet) As Field
                Return New dBASEField(_Name, _Type, _Offset, _Length, _Decimals, FieldSet)
            End Function

            Private Function Encoding() As Text.Encoding
                If _FieldSet Is Nothing Then Return Text.Encoding.Default
                Return _FieldSet.TextEncoding
            End Function

            Public Overrides Function Read(ByVal b() As Byte) As Object
                Dim Inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
                ' Trailing blanks and zero bytes are cut, so an all-blank field gives an empty
                ' string and N, D and L fields then return Nothing.
                Dim Text As String = Encoding().GetString(b, _Offset, _Length).TrimEnd(" "c, ChrW(0))
                Select Case _Type
                    Case "N"c, "F"c
                        Dim Number As Double
                        If Not Double.TryParse(Text.Trim(), Globalization.NumberStyles.Float, Inv, Number) Then Return Nothing
                        ' Without decimals a value that fits is returned as Long: "   42" gives
                        ' 42; CLng rounds halves to even, so 2.5 becomes 2.
                        If _Decimals = 0 AndAlso Math.Abs(Number) <= Long.MaxValue Then Return CLng(Number)
                        Return Number
                    Case "D"c
                        Dim Value As Date
                        ' Needs exactly eight digits in year, month, day order; anything else
                        ' returns Nothing.
                        If Date.TryParseExact(Text.Trim(), "yyyyMMdd", Inv, Globalization.DateTimeStyles.None, Value) Then Return Value
                        Return Nothing
                    Case "L"c
                        ' Case-insensitive: T and Y give True, F and N give False, any other
                        ' letter gives Nothing.
                        Select Case Text.Trim().ToUpperInvariant()
                            Case "T", "Y" : Return True
                            Case "F", "N" : Return False
                            Case Else : Return Nothing
                        End Select
                    Case Else
                        Return Text
                End Select
            End Function

            Public Overrides Function Write(ByVal b() As Byte, ByVal Value As Object) As Boolean
                Dim Inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
                Dim Text As String
                Try
                    ' Nothing and DBNull both leave the field filled with blanks.
                    If Value Is Nothing OrElse TypeOf Value Is DBNull Then
                        Text = ""
                    Else
                        Select Case _Type
                            Case "N"c, "F"c
                                ' Right-aligned with Decimals places: 3.14159 in a field of length
                                ' 8 with 2 decimals becomes "    3.14".
                                Text = CDbl(Value).ToString("F" & _Decimals, Inv).PadLeft(_Length)
                            Case "D"c
                                Text = CDate(Value).ToString("yyyyMMdd", Inv)
                            Case "L"c
                                Text = If(CBool(Value), "T", "F")
                            Case Else
                                Text = CStr(Value)
                        End Select
                    End If
                Catch ex As InvalidCastException
                    ' Only InvalidCastException is turned into False, as from CDbl on non-numeric
                    ' text; other exceptions propagate.
                    Return False
                End Try

                Dim Data() As Byte = Encoding().GetBytes(Text)
                ' Length is measured in encoded bytes; 123456.7 with 2 decimals gives nine
                ' characters, too long for 8, so False is returned and the buffer stays unchanged.
                If Data.Length > _Length Then Return False
                ' Text is left-aligned and the rest of the field filled with spaces.
                For i As Integer = 0 To _Length - 1
                    b(_Offset + i) = If(i < Data.Length, Data(i), CByte(&H20))
                Next
                Return True
            End Function

            Public Overrides Function ValueType() As Type
                Select Case _Type
                    ' Matches Read: Long without decimals, Double with them.
                    Case "N"c, "F"c : Return If(_Decimals = 0, GetType(Long), GetType(Double))
                    Case "D"c : Return GetType(Date)
                    Case "L"c : Return GetType(Boolean)
                    Case Else : Return GetType(String)
                End Select
            End Function

            Public Overrides Function TypeOfValue() As String
                Return _Type
            End Function

            Public Overrides Function TypeDescription() As String
                Select Case _Type
                    Case "C"c : Return "Character"
                    Case "N"c : Return "Numeric"
                    Case "F"c : Return "Float"
                    Case "D"c : Return "Date"
                    Case "L"c : Return "Logical"
                    Case "M"c : Return "Memo"
                    Case Else : Return _Type
                End Select
            End Function

            Public Overrides Function Self() As Field
                Return Me
            End Function

            Public Overrides ReadOnly Property DataLength As Integer
                Get
                    Return _Length
                End Get
            End Property

            Public Overrides ReadOnly Property BinaryLength As Integer
                Get
                    ' Same as the field length; ReadHeader adds it up to place each following
                    ' field.
                    Return _Length
                End Get
            End Property
        End Class

    End Class

End Namespace
