Imports System.IO
Imports System.Text

<System.Diagnostics.DebuggerDisplay("Binary: Size={Count}, ByteOrder={ByteOrder}, CharSet={mv_Code}, CodePage={mv_CodePageNumber}")>
Public Class Binary
    Implements IComparable(Of Binary)

    'Properties
#Region "Members"
    Public Event ArrayHandleChanged(sender As Binary, newArray As Byte())

    'Variables
    Public [Error] As New ErrorContainer(Me.GetType().Name)

    'Property variables
    Protected _Name As String = "" 'the name, given by the user
    Protected _File As String = "" 'if object created from file
    Protected mv_PositionCursor As Integer = 0
    Protected mv_CodePageNumber As Integer = 28591
    Protected mv_Code As BinaryCharSet
    Private mv_Array() As Byte = New Byte() {}
    Private mv_oConv As Convert = New IConvert
    Protected _ObjectName As String = Me.GetType().Name & "/" 'the class orientated name of the current instance.

    'Support for other string functions via CLASS
    Protected _TextConvert As System.Text.Encoding

    ''' <summary>
    ''' Text of the charset Default: the ANSI code page (Windows-1252) the program's texts and VB's Chr/Asc use; Mono's
    ''' system default would be UTF-8.
    ''' </summary>
    Public Shared ReadOnly AnsiEncoding As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252)

    'Property
    Private _Backup As Boolean = True

#End Region


    Public Shared Function CreateInstance(ByVal Size As Integer,
                                          Optional ByVal ByteOrder As String = Nothing,
                                          Optional Name As String = "",
                                          Optional CharSet As BinaryCharSet = BinaryCharSet.Default,
                                          Optional CodePageNumber As Integer = -1) As Binary
        Select Case Size
            'Kleiner als 60MB
            Case Is < 60000000
                'Array in einer Variable passend deklarieren
                Dim Buffer(Size - 1) As Byte
                Return New Binary(Buffer, ByteOrder, Name, CharSet, CodePageNumber)

                'Groesser oder gleich 60 MB
            Case Else
                Return New BigBinary(Size, ByteOrder, Name, CharSet, CodePageNumber, ByteArray.SourceType.Automatic)

        End Select
    End Function

    ''' <summary>
    ''' OBSOLETE: Besser CreateInstance(ByVal Size As Integer ...) nutzen, da Die genaue Stringgroesse Sinn macht
    ''' </summary>
    ''' <param name="ByteOrder"></param>
    ''' <param name="Name"></param>
    ''' <param name="CharSet"></param>
    ''' <param name="CodePageNumber"></param>
    ''' <returns></returns>
    Public Shared Function CreateInstance(Optional ByVal ByteOrder As String = Nothing, 'This is the Intel format, other option is Motorola
                                          Optional Name As String = "",
                                          Optional CharSet As BinaryCharSet = BinaryCharSet.Default,
                                          Optional CodePageNumber As Integer = -1) As Binary
        Return New Binary(Nothing, ByteOrder, Name, CharSet, CodePageNumber)
    End Function

    Public Shared Function CreateInstance(ByVal Source() As Byte,
                                          Optional ByVal ByteOrder As String = Nothing,
                                          Optional Name As String = "",
                                          Optional CharSet As BinaryCharSet = BinaryCharSet.Default,
                                          Optional CodePageNumber As Integer = -1) As Binary
        Try
            Select Case Source.Length
                Case Is < 60000000
                    Return New Binary(Source, ByteOrder, Name, CharSet, CodePageNumber)
                Case Else
                    Return New BigBinary(Source, ByteOrder, Name, CharSet, CodePageNumber, ByteArray.SourceType.Automatic)
            End Select

            'System Object Out Of Memory
        Catch ex As OutOfMemoryException
            Return New BigBinary(Source, ByteOrder, Name, CharSet, CodePageNumber, ByteArray.SourceType.Automatic)
        End Try
    End Function

    Public Shared Function CreateInstance(ByVal Stream As System.IO.Stream,
                                          Optional ByVal ByteOrder As String = Nothing,
                                          Optional Name As String = "",
                                          Optional CharSet As BinaryCharSet = BinaryCharSet.Default,
                                          Optional CodePageNumber As Integer = -1) As Binary
        Try
            If Not Stream.CanSeek Then GoTo CreateInstance_DefaultCase

            Select Case Stream.Length
                Case Is < 60000000L
                    Return New Binary(Stream, ByteOrder, Name, CharSet, CodePageNumber)
                Case Else
                    Return New BigBinary(Stream, ByteOrder, Name, CharSet, CodePageNumber, ByteArray.SourceType.Automatic)
            End Select

CreateInstance_DefaultCase:
            Return New Binary(Stream, ByteOrder, Name, CharSet, CodePageNumber)

            'System Object Out Of Memory
        Catch ex As OutOfMemoryException
            Return New BigBinary(Stream, ByteOrder, Name, CharSet, CodePageNumber, ByteArray.SourceType.Automatic)
        End Try
    End Function

    Public Shared Function CreateInstance(ByVal Text As String,
                                          Optional ByteOrder As String = Nothing,
                                          Optional Name As String = "",
                                          Optional CharSet As BinaryCharSet = BinaryCharSet.Default,
                                          Optional CodePageNumber As Integer = -1) As Binary
        'Array in einer Variable passend deklarieren
        Try
            Return New Binary(Text, ByteOrder, Name, CharSet, CodePageNumber)

            'System Object Out Of Memory
        Catch ex As OutOfMemoryException
            Return New BigBinary(Text, ByteOrder, Name, CharSet, CodePageNumber, ByteArray.SourceType.Automatic)
        End Try

    End Function

    'Functions
#Region "Constructor"
    Public Sub New(Optional ByVal Source As Object = Nothing,
                   Optional ByVal ByteOrder As String = Nothing,
                   Optional Name As String = "",
                   Optional CharSet As BinaryCharSet = BinaryCharSet.Default,
                   Optional CodePageNumber As Integer = -1)
        _Name = Name
        _ObjectName = Me.GetType.Name & ")" & _Name & "+"

        'Set Byteorder
        If Not String.IsNullOrEmpty(ByteOrder) Then Me.ByteOrder = ByteOrder

        'Set Codepage
        Select Case CharSet
            Case BinaryCharSet.CodePage
                If CodePageNumber >= 0 Then Me.CodePageNumber = CodePageNumber
            Case Else : Me.CharSet = CharSet
        End Select

        'Set Array Content
        Select Case True

            'Data Type
            Case TypeOf Source Is Byte()
                mv_Array = CType(Source, Byte())

            Case TypeOf Source Is Binary
                mv_Array = CType(Source, Binary).getByteArray(0)

            Case TypeOf Source Is String
                mv_Array = _TextConvert.GetBytes(CStr(Source))

            Case Source Is Nothing
                mv_Array = New Byte() {}

            Case TypeOf Source Is Byte
                mv_Array = New Byte() {CByte(Source)}

            Case TypeOf Source Is IO.Stream
                'Copy over the data of the stream
                Dim BufferSize As Integer = 65536
                With CType(Source, IO.Stream)

                    'Some streams only provide header info, avoid this
                    If Not .CanRead Then GoTo CreateInstance_Default_Case

                    'Prevents stream reserving some Kbytes of RAM
                    Dim StreamLength As Long = -1
                    If .CanSeek Then StreamLength = .Length

                    If StreamLength > Integer.MaxValue Then
                        GoTo CreateInstance_Default_Case
                    End If

                    Select Case StreamLength
                        Case -1

                            'Es werden immer nur 4 Kbytes convertiert, weil die dll unten und der Stream asynchron laufen
                            'und kein gemeinsamer Buffer gefunden wurde.
                            BufferSize = Math.Min(BufferSize, 4096)

                            Using Writer As New IO.MemoryStream
                                ReDim mv_Array(BufferSize - 1)
                                Dim wait As DateTime = Now.AddSeconds(1)
                                Dim read As Integer
                                Do
                                    read = .Read(mv_Array, 0, BufferSize)
                                    Writer.Write(mv_Array, 0, read)
                                Loop Until read = 0 AndAlso (Writer.Position <> 0 OrElse Now >= wait)
                                Writer.Flush()
                                mv_Array = Writer.ToArray
                                Writer.Close()
                            End Using

                        Case Else
                            'Normal arbeiten, Speicher wird fuer gesamte Datei belegt.
                            ReDim mv_Array(CInt(StreamLength) - 1)
                            Dim offset As Integer = 0
                            Dim remaining As Long = StreamLength
                            Do
                                Dim read As Integer = .Read(mv_Array, offset, CInt(Math.Min(BufferSize, remaining)))
                                offset += read
                                remaining -= read
                                If read = 0 OrElse remaining = 0 Then Exit Do
                            Loop While offset < StreamLength
                    End Select

                End With

            Case Else
CreateInstance_Default_Case:
                mv_Array = New Byte() {}
                [Error].Raise(-2147221503, "", _ObjectName & "Nicht unterstützter Datentyp", TypeName(Source)) 'Nicht unterstuetzter Datentyp.
        End Select

    End Sub
#End Region

#Region "Properties"

    'Properties
    Public Property Backup As Boolean
        Get
            Return _Backup
        End Get
        Set(value As Boolean)
            _Backup = value
        End Set
    End Property

    Public Overridable Property ByteOrder() As String
        Get
            Return If(TypeOf mv_oConv Is MConvert, "MM", "II")
        End Get
        Set(ByVal Value As String)
            Select Case Value
                Case Me.ByteOrder 'no Change
                Case Else
                    Select Case Value.ToUpper
                        Case "INTEL", "II", ""
                            mv_oConv = New IConvert
                            Select Case mv_Code
                                Case BinaryCharSet.Unicode : CharSet = BinaryCharSet.Unicode
                            End Select
                        Case "MOTOROLA", "MM"
                            mv_oConv = New MConvert
                            Select Case mv_Code
                                Case BinaryCharSet.Unicode : CharSet = BinaryCharSet.Unicode
                            End Select
                        Case Else
                            [Error].Raise(-2147221502, "", _ObjectName & "", Value) 'Nicht unterstuetzte Byteorder (MSB/LSB).
                    End Select
            End Select
        End Set
    End Property

    Public Overridable Property CharSet() As BinaryCharSet
        Get
            Return mv_Code
        End Get
        Set(ByVal Value As BinaryCharSet)

            Select Case Value
                Case BinaryCharSet.Default
                    _TextConvert = Binary.AnsiEncoding
                Case BinaryCharSet.Ascii
                    _TextConvert = System.Text.Encoding.ASCII
                Case BinaryCharSet.UTF7
                    _TextConvert = System.Text.Encoding.UTF7
                Case BinaryCharSet.UTF8
                    _TextConvert = System.Text.Encoding.UTF8
                Case BinaryCharSet.UTF32
                    _TextConvert = System.Text.Encoding.UTF32
                Case BinaryCharSet.Unicode
                    Select Case mv_oConv.ByteOrder
                        Case "INTEL"
                            _TextConvert = System.Text.Encoding.Unicode
                        Case "MOTOROLA"
                            _TextConvert = System.Text.Encoding.BigEndianUnicode
                    End Select
                Case BinaryCharSet.Macintosh
                    _TextConvert = System.Text.Encoding.GetEncoding(10000)
                Case BinaryCharSet.CodePage
                    Try
                        _TextConvert = System.Text.Encoding.GetEncoding(mv_CodePageNumber)
                    Catch ex As ArgumentOutOfRangeException
                        [Error].Raise(-2147221499, "", ex.Source, mv_CodePageNumber)
                        Value = BinaryCharSet.Default
                        _TextConvert = Binary.AnsiEncoding

                    Catch ex As NotSupportedException
                        [Error].Raise(-2147221499, "", ex.Source, mv_CodePageNumber)
                        Value = BinaryCharSet.Default
                        _TextConvert = Binary.AnsiEncoding

                    Catch ex As Exception
                        [Error].Raise(-2147221499, ex.Message, ex.Source, mv_CodePageNumber)
                        Value = BinaryCharSet.Default
                        _TextConvert = Binary.AnsiEncoding

                    End Try
                Case Else
                    Exit Property
            End Select
            mv_Code = Value
        End Set
    End Property

    Public Property CodePageNumber() As Integer
        Get
            Return mv_CodePageNumber
        End Get
        Set(ByVal Value As Integer)
            'Only change encoding, when codepage shall change
            Select Case mv_Code
                Case BinaryCharSet.CodePage
                    If mv_CodePageNumber = Value Then Exit Property
            End Select

            Try
                _TextConvert = System.Text.Encoding.GetEncoding(Value)
                mv_Code = BinaryCharSet.CodePage

            Catch ex As ArgumentOutOfRangeException
                [Error].Raise(-2147221499, "", ex.Source, mv_CodePageNumber)
                mv_Code = BinaryCharSet.Default
                _TextConvert = Binary.AnsiEncoding

            Catch ex As NotSupportedException
                [Error].Raise(-2147221499, "", ex.Source, mv_CodePageNumber)
                mv_Code = BinaryCharSet.Default
                _TextConvert = Binary.AnsiEncoding

            Catch ex As Exception
                [Error].Raise(-2147221499, ex.Message, ex.Source, mv_CodePageNumber)
                mv_Code = BinaryCharSet.Default
                _TextConvert = Binary.AnsiEncoding

            End Try

            'Always set the codepage, just in case of an error
            mv_CodePageNumber = Value
        End Set
    End Property

    Public Property Cursor() As Integer
        Get
            Return mv_PositionCursor
        End Get
        Set(ByVal Value As Integer)
            'Disallow negative cursor
            If Value < 0 Then Value = 0
            mv_PositionCursor = Value
            'Set cursor to end of binary, if trying to go beyond end
            If mv_PositionCursor > Me.Count Then mv_PositionCursor = Me.Count
        End Set
    End Property

    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
            _ObjectName = Me.GetType.Name & ")" & _Name & "+"
        End Set
    End Property

    Public Property File() As String
        Get
            Return _File
        End Get
        Set(ByVal Value As String)
            _File = Value
        End Set
    End Property

#End Region

    Public Overridable Sub Resize(ByVal newSize As UInteger)
        'Resize buffer
        Array.Resize(Of Byte)(mv_Array, CInt(newSize))
        'Cursor on a safe place
        mv_PositionCursor = 0

        'Notify event listeners, that the object behind is now new and should be used instead of the old one
        RaiseEvent ArrayHandleChanged(Me, mv_Array)

    End Sub

    Public Overridable Sub Resize(ByVal newSize As Integer)
        'Resize buffer
        Array.Resize(Of Byte)(mv_Array, newSize)
        'Cursor on a safe place
        mv_PositionCursor = 0

        'Notify event listeners, that the object behind is now new and should be used instead of the old one
        RaiseEvent ArrayHandleChanged(Me, mv_Array)

    End Sub

    Public Overridable ReadOnly Property Count() As Integer
        Get
            Return mv_Array.Length
        End Get
    End Property

    Public Overridable Function Add(ByVal NewData As Byte()) As Boolean
        Dim numberOfBytes As Integer = NewData.Length
        Dim oldLength As Integer = mv_Array.Length

        'Resize buffer
        Array.Resize(Of Byte)(mv_Array, oldLength + numberOfBytes)

        'Copy over new data
        Array.Copy(NewData, 0, mv_Array, oldLength, numberOfBytes)

        RaiseEvent ArrayHandleChanged(Me, mv_Array)

        Return True
    End Function

    ''' <summary>
    ''' Adds the complete string, namly the chars, not the bytes
    ''' </summary>
    ''' <param name="Value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Add(ByVal Value As String) As Boolean
        Add = insString(Value)
    End Function

    Public Overridable Function Add(ByVal NewData As Binary) As Boolean
        Dim numberOfBytes As Integer = NewData.Count
        Dim oldLength As Integer = mv_Array.Length

        'Resize buffer
        Array.Resize(Of Byte)(mv_Array, oldLength + numberOfBytes)

        'Copy over new data
        Array.Copy(NewData.getByteArray(), 0, mv_Array, oldLength, numberOfBytes)

        RaiseEvent ArrayHandleChanged(Me, mv_Array)

        Return True
    End Function

    Public Overridable Function ReadFile(Optional ByVal FileName As String = "",
                                       Optional ByRef Length As Integer = -1) As Boolean

        Dim retVal As Boolean = False
        'Determine filename
        If FileName.Length = 0 Then FileName = _File

        'Try to read
        retVal = True
        Try

            If Length = -1 Then
                mv_Array = My.Computer.FileSystem.ReadAllBytes(FileName)
                _File = FileName
            Else
                Dim fs As IO.FileStream = Nothing
                Try
                    fs = IO.File.OpenRead(FileName)
                    If Length > fs.Length Then Length = CInt(fs.Length)
                    Array.Resize(Of Byte)(mv_Array, Length)
                    fs.Read(mv_Array, 0, Length)
                    fs.Close()
                    fs.Dispose()
                    _File = FileName
                Catch ex As Exception
                    If Not fs Is Nothing Then fs.Close() : fs.Dispose()
                    retVal = False
                    [Error].Raise(-2147221504 + Err.Number, CStr(Err.Number) & "; " & ex.Message, _ObjectName & "", FileName & "' BytesToRead = " & Length.ToString & " ")
                End Try
                fs = Nothing
            End If

        Catch ex As Exception
            retVal = False
            [Error].Raise(-2147221504 + Err.Number, CStr(Err.Number) & "; " & ex.Message, _ObjectName & "", FileName)
        End Try

        mv_PositionCursor = 0
        RaiseEvent ArrayHandleChanged(Me, mv_Array)

        Return retVal
    End Function

    'Override this function with asynchron code and offload
    Public Overridable Function WriteFile(Optional FileName As String = "") As Boolean
        Dim retVal As Boolean = False

        'Parameters
        If String.IsNullOrEmpty(FileName) Then FileName = _File
        If String.IsNullOrEmpty(FileName) Then Return False

        'Save
        retVal = True
        Dim tempFilename As String = Nothing

        'Create a temporary backup
        Dim finalFileMoved As Boolean = False
        Try
            'Backup
            If _Backup Then
                If IO.File.Exists(FileName) Then
                    'Build new temporary file
                    tempFilename = RenraRia.Path.GetTemporaryFileName(IO.Path.GetDirectoryName(FileName), False, IO.Path.GetFileName(FileName) & "˾")
                    'New into Temporary, old away
                    IO.File.Move(FileName, tempFilename)
                    'Store state of original file for future
                    finalFileMoved = True
                End If
            End If

            Dim fs As IO.FileStream = Nothing
            Try

                'Put file in place
                fs = IO.File.OpenWrite(FileName)

                'Wir schreiben immer 16 KByte Bloecke
                Dim offset As Integer
                Dim Restlaenge As Integer = mv_Array.Length Mod 16384

                For offset = 0 To mv_Array.Length - 16384 - Restlaenge Step 16384
                    Const BlocksizeBytes As Integer = 16384
                    fs.Write(mv_Array, offset, BlocksizeBytes)
                Next

                'Rest holen
                If Restlaenge > 0 Then
                    fs.Write(mv_Array, mv_Array.Length - Restlaenge, Restlaenge)
                End If
            Finally

                If Not fs Is Nothing Then
                    If Not _Backup Then fs.SetLength(mv_Array.Length)
                    fs.Flush()
                    fs.Close()
                    fs.Dispose()
                End If

            End Try

            _File = FileName

            'Remove backup file
            If finalFileMoved Then
                IO.File.Delete(tempFilename)
            End If

            WriteFile = True

        Catch ex As Exception
            [Error].Raise(-2147221504 + Err.Number, CStr(Err.Number) & "; " & ex.Message, _ObjectName & "", FileName)
            'Couldn't save original file
            If finalFileMoved Then
                If IO.File.Exists(FileName) Then
                    'Kill new file
                    IO.File.Delete(FileName)
                End If
                'Save backup to original name
                IO.File.Move(tempFilename, FileName)
            End If
            WriteFile = False
        Finally
            mv_PositionCursor = mv_Array.Length
        End Try
    End Function

    'Should be overwritten
    Public Overridable Function WriteFile(Writeable As IO.Stream) As Boolean
        Dim retVal As Boolean = False

        'Parameters
        If Writeable Is Nothing OrElse Not Writeable.CanWrite Then
            Return False
        End If

        'Save
        retVal = True
        Try

            Try

                'write data
                Dim offset As Integer
                Dim Restlaenge As Integer = mv_Array.Length Mod 512

                For offset = 0 To mv_Array.Length - 512 - Restlaenge Step 512
                    Writeable.Write(mv_Array, offset, 512)
                Next

                'Rest holen
                If Restlaenge > 0 Then
                    Writeable.Write(mv_Array, mv_Array.Length - Restlaenge, Restlaenge)
                End If
            Finally

                If Not Writeable Is Nothing Then
                    Writeable.Flush()
                    Writeable.Close()
                    Writeable.Dispose()
                End If

            End Try

            WriteFile = True

        Catch ex As Exception
            [Error].Raise(-2147221504 + Err.Number, CStr(Err.Number) & "; " & ex.Message, _ObjectName & "", "")
            WriteFile = False
        Finally
            mv_PositionCursor = mv_Array.Length
        End Try
    End Function

    Public Overridable Function getStringByCursor(Optional ByVal Length As Integer = -1) As String

        Static ReadyCleanName As String = _ObjectName & ".getStringByCursor()"

        'Test if end of file
        Dim temp As Integer
        If mv_PositionCursor >= mv_Array.Length Then
            [Error].Raise(-2147221500, "", ReadyCleanName, mv_PositionCursor.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            Return ""
        End If

        'Default Value for Length
        temp = mv_PositionCursor
        If Length = -1 Then Length = mv_Array.Length - temp

        'Test if string reaches over end of buffer
        If temp + Length > mv_Array.Length Then
            [Error].Raise(-2147221501, "", ReadyCleanName, mv_PositionCursor.ToString & ";" & Length.ToString)

            'Cancel and read till end of buffer
            Length = mv_Array.Length - temp
        End If

        'Convert data
        mv_PositionCursor = temp + Length
        If Length > 0 Then
            'Cursor verschieben und gelesenen String zurueckgeben
            mv_PositionCursor = temp + Length
            Return _TextConvert.GetString(mv_Array, temp, Length)
        Else
            'oops
            mv_PositionCursor = mv_Array.Length
            [Error].Raise(-2147221500, "", ReadyCleanName, mv_PositionCursor.ToString & ";" & Length.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            Return ""
        End If

    End Function

    Public Overridable Function getString(Optional StartAt As Integer = 0, Optional Length As Integer = -1) As String
        Static ReadyCleanName As String = _ObjectName & ".getString()"
        If Length = -1 Then Length = mv_Array.Length - StartAt

        If StartAt + Length > mv_Array.Length Then
            'Fehlerfall, Zugriff jenseits von Listenende
            Length = mv_Array.Length - StartAt
            [Error].Raise(-2147221501, "", ReadyCleanName, StartAt.ToString & ";" & Length.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
        End If

        If Length > 0 Then
            Return _TextConvert.GetString(mv_Array, StartAt, Length)
        End If

        [Error].Raise(-2147221500, "", ReadyCleanName, StartAt.ToString & ";" & Length.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
        Return ""
    End Function

    Public Overridable Function getString(ByVal TextEncoding As System.Text.Encoding, Optional StartAt As Integer = 0, Optional Length As Integer = -1) As String
        Static ReadyCleanName As String = _ObjectName & ".getString()"

        If TextEncoding Is Nothing Then TextEncoding = _TextConvert

        If Length = -1 Then Length = mv_Array.Length - StartAt

        If StartAt + Length > mv_Array.Length Then
            'Fehlerfall, Zugriff jenseits von Listenende
            Length = mv_Array.Length - StartAt
            [Error].Raise(-2147221501, "", ReadyCleanName, StartAt.ToString & ";" & Length.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
        End If

        If Length > 0 Then
            Return TextEncoding.GetString(mv_Array, StartAt, Length)
        End If

        [Error].Raise(-2147221500, "", ReadyCleanName, StartAt.ToString & ";" & Length.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
        Return ""
    End Function

    Public Overridable Function getASCIIZ(Optional StartAt As Integer = 0, Optional Length As Integer = 0) As String
        Dim EndPos As Integer

        If StartAt < 0 Then StartAt = 0

        'Nimm das Ende der Liste
        If StartAt >= mv_Array.Length Then
            [Error].Raise(-2147221500, "", _ObjectName & ".getString()", StartAt.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            Return ""
        End If

        If Length < 1 Then
            'Lies bis zur naechsten Null als Abschluss
            EndPos = Array.IndexOf(Of Byte)(mv_Array, CByte(0), StartAt)
            If EndPos = -1 Then EndPos = mv_Array.Length
        Else
            'lese ab der gewuenschten Position hoechstens Length Bytes
            If StartAt + Length > mv_Array.Length Then Length = mv_Array.Length - StartAt
            If Length < 1 Then Return ""
            EndPos = Array.IndexOf(Of Byte)(mv_Array, CByte(0), StartAt, Length)
            If EndPos = -1 Then EndPos = StartAt + Length
        End If

        Return _TextConvert.GetString(mv_Array, StartAt, EndPos - StartAt)
    End Function

    Public Overridable Function getASCIIZ(TextEncoding As System.Text.Encoding, Optional StartAt As Integer = 0, Optional Length As Integer = 0) As String
        Dim EndPos As Integer

        If StartAt < 0 Then StartAt = 0

        If TextEncoding Is Nothing Then TextEncoding = _TextConvert

        'Nimm das Ende der Liste
        If StartAt >= mv_Array.Length Then
            [Error].Raise(-2147221500, "", _ObjectName & ".getString()", StartAt.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            Return ""
        End If

        If Length < 1 Then
            'Lies bis zur naechsten Null als Abschluss
            EndPos = Array.IndexOf(Of Byte)(mv_Array, CByte(0), StartAt)
            If EndPos = -1 Then EndPos = mv_Array.Length
        Else
            'lese ab der gewuenschten Position hoechstens Length Bytes
            If StartAt + Length > mv_Array.Length Then Length = mv_Array.Length - StartAt
            If Length < 1 Then Return ""
            EndPos = Array.IndexOf(Of Byte)(mv_Array, CByte(0), StartAt, Length)
            If EndPos = -1 Then EndPos = StartAt + Length
        End If

        Return TextEncoding.GetString(mv_Array, StartAt, EndPos - StartAt)
    End Function

    Public Overridable Function getASCIIZByCursor() As String
        Dim EndPos As Integer
        Dim StartAt As Integer = mv_PositionCursor
        'Nimm das Ende der Liste
        If StartAt >= mv_Array.Length Then
            [Error].Raise(-2147221500, "", _ObjectName & ".getString()", StartAt.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            mv_PositionCursor = mv_Array.Length
            Return ""
        End If

        EndPos = Array.IndexOf(Of Byte)(mv_Array, CByte(0), StartAt)
        If EndPos = -1 Then EndPos = mv_Array.Length
        'String zurueckgeben und Cursor verschieben
        mv_PositionCursor = EndPos + 1
        Return _TextConvert.GetString(mv_Array, StartAt, EndPos - StartAt)
    End Function

    ''' <summary>
    ''' Reads the whole text till the endmark occures first time. Does not need multibytes.
    ''' </summary>
    ''' <param name="EndMark"></param>
    ''' <param name="StartAt"></param>
    ''' <returns></returns>
    Public Overridable Function getString2EndMark(EndMark As Char, StartAt As Integer) As String
        If StartAt < 0 Then StartAt = 0

        'Nimm das Ende der Liste
        If StartAt >= mv_Array.Length Then
            [Error].Raise(-2147221500, "", _ObjectName & ".getString()", StartAt.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            Return ""
        End If

        Dim temp As Integer = Array.IndexOf(Of Byte)(mv_Array, CByte(AscW(EndMark) And 255), StartAt)
        If temp = -1 Then temp = mv_Array.Length

        'erstelle den String und gebe ihn zurueck.
        Return _TextConvert.GetString(mv_Array, StartAt, temp - StartAt)
    End Function

    Public Overridable Function insStringByCursor(ByVal Value As String) As Boolean
        Dim Length As Integer = _TextConvert.GetByteCount(Value)
        Dim OldLength As Integer = mv_Array.Length

        'Einfuegeposition merken
        Dim StartAt As Integer = mv_PositionCursor

        'Hole Infos zum Start- und Endpunkt
        If StartAt < 0 Then StartAt = 0
        If Length = 0 Then Return True

        If StartAt > OldLength Then
            'Fehlerfall, Zugriff jenseits von Listenende
            [Error].Raise(-2147221500, "", _ObjectName & "", StartAt.ToString & ";" & Length.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            Return False
        End If

        'Speicher vergroessern
        Array.Resize(Of Byte)(mv_Array, OldLength + Length)

        'Daten verschieben
        If StartAt < OldLength Then
            Array.Copy(mv_Array, StartAt, mv_Array, StartAt + Length, OldLength - StartAt)
        End If

        mv_PositionCursor = StartAt + Length

        'Neues Stueck einfuegen
        Array.Copy(_TextConvert.GetBytes(Value), 0, mv_Array, StartAt, Length)

        RaiseEvent ArrayHandleChanged(Me, mv_Array)

        Return True
    End Function

    Public Overridable Function insString(ByVal Value As String, Optional ByVal StartAt As Integer = -1) As Boolean
        Dim Length As Integer = _TextConvert.GetByteCount(Value)
        Dim OldLength As Integer = mv_Array.Length

        'Hole Infos zum Start- und Endpunkt
        If StartAt < 0 Then StartAt = OldLength
        If Length = 0 Then Return True

        If StartAt > OldLength Then
            'Fehlerfall, Zugriff jenseits von Listenende
            [Error].Raise(-2147221500, "", _ObjectName & "", StartAt.ToString & ";" & Length.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            Return False
        End If

        'Speicher vergroessern
        Array.Resize(Of Byte)(mv_Array, OldLength + Length)

        'Daten verschieben
        If StartAt < OldLength Then
            Array.Copy(mv_Array, StartAt, mv_Array, StartAt + Length, OldLength - StartAt)
        End If

        'Neues Stueck einfuegen
        Array.Copy(_TextConvert.GetBytes(Value), 0, mv_Array, StartAt, Length)

        RaiseEvent ArrayHandleChanged(Me, mv_Array)

        Return True
    End Function

    ''' <summary>
    ''' Reads from the current Position up to the enf when the EndMark occures
    ''' </summary>
    ''' <param name="EndMark"></param>
    ''' <returns></returns>
    Public Overridable Function getString2EndMark(EndMark As Char) As String
        Dim EndPos As Integer
        Dim StartAt As Integer = mv_PositionCursor
        'Nimm das Ende der Liste
        If StartAt >= mv_Array.Length Then
            [Error].Raise(-2147221500, "", _ObjectName & "", StartAt.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            mv_PositionCursor = mv_Array.Length
            Return ""
        End If

        EndPos = Array.IndexOf(Of Byte)(mv_Array, CByte(AscW(EndMark) And 255), StartAt)
        If EndPos = -1 Then EndPos = mv_Array.Length
        mv_PositionCursor = EndPos + 1
        Return _TextConvert.GetString(mv_Array, StartAt, EndPos - StartAt)
    End Function

    Public Overridable Function SplitBinary(ByVal Trenner As Byte, Optional ByVal Count As Integer = -1) As System.Collections.Generic.List(Of String)
        Dim EndPos As Integer
        Dim StartAt As Integer = 0
        Dim sList As New System.Collections.Generic.List(Of String)

        Do Until Count = 0
            Count -= 1

            EndPos = Array.IndexOf(Of Byte)(mv_Array, Trenner, StartAt)
            If EndPos = -1 OrElse Count = 0 Then
                'Letztes Stueck bis zum Ende
                EndPos = mv_Array.Length
                sList.Add(_TextConvert.GetString(mv_Array, StartAt, EndPos - StartAt))
                Exit Do
            End If

            sList.Add(_TextConvert.GetString(mv_Array, StartAt, EndPos - StartAt))
            StartAt = EndPos + 1
        Loop

        Return sList
    End Function

    Public Overridable Function getByteArrayByCursor(Optional ByVal Length As Integer = -1) As Byte()
        Dim temp As Integer = mv_PositionCursor

        If Length < 0 Then Length = mv_Array.Length - temp

        If mv_Array.Length > 0 Then
            If temp + Length <= mv_Array.Length Then
                'Daten kopieren
                Dim ret(Length - 1) As Byte
                Array.Copy(mv_Array, temp, ret, 0, Length)
                mv_PositionCursor = temp + Length
                Return ret
            End If

            'Fehlerfall, Zugriff auf Daten ueber Binaryende hinaus
            [Error].Raise(-2147221500, "", _ObjectName & "", temp.ToString & ";" & Length.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
        End If

        Return New Byte() {}
    End Function

    Public Overridable Function getByteArray(Optional ByVal StartAt As Integer = -1, Optional ByVal Length As Integer = -1) As Byte()
        If StartAt < 0 Then StartAt = 0
        If Length < 0 Then Length = mv_Array.Length - StartAt

        If mv_Array.Length > 0 Then
            If StartAt + Length <= mv_Array.Length Then
                'Daten kopieren
                Dim ret(Length - 1) As Byte
                Array.Copy(mv_Array, StartAt, ret, 0, Length)
                Return ret
            End If

            'Fehlerfall, Zugriff auf Daten ueber Binaryende hinaus
            [Error].Raise(-2147221500, "", _ObjectName & "", StartAt.ToString & ";" & Length.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
        End If

        Return New Byte() {}
    End Function

    Public Overridable Function WriteToByteArray(ByVal destBuffer() As Byte, ByVal destIndex As Integer,
                                               Optional ByVal sourceIndex As Integer = 0,
                                               Optional ByRef Length As Integer = -1) As Boolean

        Try
            If destBuffer Is Nothing Then
                'Fehlerfall, null als Buffer
                [Error].Raise(-2147221500, "", _ObjectName & "", sourceIndex.ToString & ";" & Length.ToString & ";" & destIndex.ToString)
                Return False
            End If

            If Length < 0 Then Length = mv_Array.Length - sourceIndex

            'Kopieren
            Array.Copy(mv_Array, sourceIndex, destBuffer, destIndex, Length)

            Return True

        Catch ex As Exception
            [Error].Raise(-2147221500, "", _ObjectName & "", sourceIndex.ToString & ";" & Length.ToString & ";" & CStr(destBuffer.Length) & ";" & destIndex.ToString)
            Return False
        End Try
    End Function

    Public Overridable Function getSByteArray(Optional ByVal StartAt As Integer = -1, Optional ByVal Length As Integer = -1) As SByte()
        If StartAt < 0 Then StartAt = 0
        If Length < 0 Then Length = mv_Array.Length - StartAt

        If mv_Array.Length > 0 Then
            If StartAt + Length <= mv_Array.Length Then
                'Daten kopieren
                Dim ret(Length - 1) As SByte
                Buffer.BlockCopy(mv_Array, StartAt, ret, 0, Length)
                Return ret
            End If

            'Fehlerfall, Zugriff auf Daten ueber Binaryende hinaus
            [Error].Raise(-2147221500, "", _ObjectName & "", StartAt.ToString & ";" & Length.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
        End If

        Return New SByte() {}
    End Function

    Public Overridable Function getUShortArray(Optional ByVal StartAt As Integer = -1, Optional ByVal Length As Integer = -1) As UShort()
        If StartAt < 0 Then StartAt = 0
        If Length < 0 Then Length = (mv_Array.Length - StartAt) >> 1

        If mv_Array.Length > 0 Then
            'Daten kopieren
            If StartAt + (Length << 1) <= mv_Array.Length Then
                Return mv_oConv.getUShortArray(mv_Array, StartAt, Length)
            End If

            'Fehlerfall, Zugriff auf Daten ueber Binaryende hinaus
            [Error].Raise(-2147221500, "", _ObjectName & "", StartAt.ToString & ";" & Length.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
        End If

        Return New UShort() {}
    End Function

    Public Overridable Function getShortArray(Optional ByVal StartAt As Integer = -1, Optional ByVal Length As Integer = -1) As Short()
        If StartAt < 0 Then StartAt = 0
        If Length < 0 Then Length = (mv_Array.Length - StartAt) >> 1

        If mv_Array.Length > 0 Then
            'Daten kopieren
            If StartAt + (Length << 1) <= mv_Array.Length Then
                Return mv_oConv.getShortArray(mv_Array, StartAt, Length)
            End If

            'Fehlerfall, Zugriff auf Daten ueber Binaryende hinaus
            [Error].Raise(-2147221500, "", _ObjectName & "", StartAt.ToString & ";" & Length.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
        End If

        Return New Short() {}
    End Function

    Public Overridable Function getUIntegerArray(Optional ByVal StartAt As Integer = -1, Optional ByVal Length As Integer = -1) As UInteger()
        If StartAt < 0 Then StartAt = 0
        If Length < 0 Then Length = (mv_Array.Length - StartAt) >> 2

        If mv_Array.Length > 0 Then
            'Daten kopieren
            If StartAt + (Length << 2) <= mv_Array.Length Then
                Return mv_oConv.getUIntegerArray(mv_Array, StartAt, Length)
            End If

            'Fehlerfall, Zugriff auf Daten ueber Binaryende hinaus
            [Error].Raise(-2147221500, "", _ObjectName & "", StartAt.ToString & ";" & Length.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
        End If

        Return New UInteger() {}
    End Function

    Public Overridable Function getIntegerArray(Optional ByVal StartAt As Integer = -1, Optional ByVal Length As Integer = -1) As Integer()
        If StartAt < 0 Then StartAt = 0
        If Length < 0 Then Length = (mv_Array.Length - StartAt) >> 2

        If mv_Array.Length > 0 Then
            'Daten kopieren
            If StartAt + (Length << 2) <= mv_Array.Length Then
                Return mv_oConv.getIntegerArray(mv_Array, StartAt, Length)
            End If

            'Fehlerfall, Zugriff auf Daten ueber Binaryende hinaus
            [Error].Raise(-2147221500, "", _ObjectName & "", StartAt.ToString & ";" & Length.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
        End If

        Return New Integer() {}
    End Function

    Public Overridable Function getSingleArray(Optional ByVal StartAt As Integer = -1, Optional ByVal Length As Integer = -1) As Single()
        If StartAt < 0 Then StartAt = 0
        If Length < 0 Then Length = (mv_Array.Length - StartAt) >> 2

        If mv_Array.Length > 0 Then
            'Daten kopieren
            If StartAt + (Length << 2) <= mv_Array.Length Then
                Return mv_oConv.getSingleArray(mv_Array, StartAt, Length)
            End If

            'Fehlerfall, Zugriff auf Daten ueber Binaryende hinaus
            [Error].Raise(-2147221500, "", _ObjectName & "", StartAt.ToString & ";" & Length.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
        End If

        Return New Single() {}
    End Function

    Public Overridable Function getDoubleArray(Optional ByVal StartAt As Integer = -1, Optional ByVal Length As Integer = -1) As Double()
        If StartAt < 0 Then StartAt = 0
        If Length < 0 Then Length = (mv_Array.Length - StartAt) >> 3

        If mv_Array.Length > 0 Then
            'Daten kopieren
            If StartAt + (Length << 3) <= mv_Array.Length Then
                Return mv_oConv.getDoubleArray(mv_Array, StartAt, Length)
            End If

            'Fehlerfall, Zugriff auf Daten ueber Binaryende hinaus
            [Error].Raise(-2147221500, "", _ObjectName & "", StartAt.ToString & ";" & Length.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
        End If

        Return New Double() {}
    End Function

    Public Overridable Function getSubBinaryByCursor(Optional ByVal Length As Integer = -1, Optional ByVal ByteOrder As String = "", Optional ByVal Name As String = Nothing) As Binary
        If mv_PositionCursor < 0 Then mv_PositionCursor = 0

        Dim temp As Integer = mv_PositionCursor

        'Byteorder
        Select Case ByteOrder.ToUpper
            Case "INTEL", "MOTOROLA"
                ByteOrder = ByteOrder.ToUpper
            Case Else
                ByteOrder = Me.ByteOrder
        End Select

        If temp >= mv_Array.Length Then
            'Fehlerfall, Cursor steht am Binaryende
            If Name Is Nothing Then Name = _Name & "-empty"
            [Error].Raise(-2147221500, "", _ObjectName & "", temp.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            Return New Binary(Nothing, ByteOrder, Name, mv_Code, mv_CodePageNumber)
        End If

        If Length < 0 Then Length = mv_Array.Length - temp

        'Name
        If Name Is Nothing Then Name = _Name & ")" & temp.ToString & ";" & Length.ToString & "(ʾ"

        If temp + Length > mv_Array.Length Then
            'Fehlerfall, Zugriff auf Daten ueber Binaryende hinaus
            mv_PositionCursor = mv_Array.Length
            [Error].Raise(-2147221501, "", _ObjectName & "", temp.ToString & ";" & Length.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            Return New Binary(getByteArray(temp), ByteOrder, Name, mv_Code, mv_CodePageNumber)
        End If

        'Neues Objekt erstellen und rueckgeben
        mv_PositionCursor = temp + Length
        Return New Binary(getByteArray(temp, Length), ByteOrder, Name, mv_Code, mv_CodePageNumber)
    End Function

    Public Overridable Function getSubBinary(ByVal StartAt As Integer, Optional ByVal Length As Integer = -1, Optional ByVal ByteOrder As String = "", Optional ByVal Name As String = Nothing) As Binary
        'Byteorder
        Select Case ByteOrder.ToUpper
            Case "INTEL", "MOTOROLA"
                ByteOrder = ByteOrder.ToUpper
            Case Else
                ByteOrder = Me.ByteOrder
        End Select

        If StartAt >= mv_Array.Length Then
            'Fehlerfall, Start hinter dem Binaryende
            If Name Is Nothing Then Name = _Name & "-empty"
            [Error].Raise(-2147221500, "", _ObjectName & "", StartAt.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            Return New Binary(Nothing, ByteOrder, Name, mv_Code, mv_CodePageNumber)
        End If

        If Length < 0 Then Length = mv_Array.Length - StartAt

        'Name
        If Name Is Nothing Then Name = _Name & ")" & StartAt.ToString & ";" & Length.ToString & "(ʾ"

        If StartAt + Length > mv_Array.Length Then
            'Fehlerfall, Zugriff auf Daten ueber Binaryende hinaus
            [Error].Raise(-2147221501, "", _ObjectName & "", StartAt.ToString & ";" & Length.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            Return New Binary(getByteArray(StartAt), ByteOrder, Name, mv_Code, mv_CodePageNumber)
        End If

        'Neues Objekt besorgen und rueckgeben
        Return New Binary(getByteArray(StartAt, Length), ByteOrder, Name, mv_Code, mv_CodePageNumber)
    End Function

    Public Overridable Function setByteArrayByCursor(ByVal NewArray() As Byte, Optional ByVal Length As Integer = -1) As Boolean
        If mv_PositionCursor < 0 Then mv_PositionCursor = 0

        Dim ModifyFrom As Integer = mv_PositionCursor

        If Length < 0 Then Length = NewArray.Length

        If ModifyFrom >= mv_Array.Length Then
            [Error].Raise(-2147221500, "", _ObjectName & "", ModifyFrom.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            mv_PositionCursor = mv_Array.Length
            Return False
        End If

        If NewArray.Length = 0 Then
            If Length > 0 Then Return False
            Return True
        End If

        If ModifyFrom + Length > mv_Array.Length Then
            'Fehlerfall, Zugriff auf Daten ueber Binaryende hinaus
            [Error].Raise(-2147221500, "", _ObjectName & "", ModifyFrom.ToString & ";" & Length.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            mv_PositionCursor = mv_Array.Length
            Return False
        End If

        'Daten kopieren
        Array.Copy(NewArray, 0, mv_Array, ModifyFrom, Length)
        mv_PositionCursor = ModifyFrom + Length
        Return True

    End Function

    Public Overridable Function setByteArray(ByVal StartAt As Integer, ByVal NewArray() As Byte, Optional ByVal Length As Integer = -1) As Boolean

        If Length < 0 Then Length = NewArray.Length

        If NewArray.Length = 0 Then
            If Length > 0 Then Return False
            Return True
        End If

        If StartAt + Length > mv_Array.Length Then
            [Error].Raise(-2147221500, "", _ObjectName & "", StartAt.ToString & ";" & Length.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            Return False
        End If

        'Daten kopieren
        Array.Copy(NewArray, 0, mv_Array, StartAt, Length)
        Return True
    End Function

    Public Overridable Function setByteArray(ByVal StartAt As Integer, ByVal OtherArray() As Byte, ByVal Offset As Integer, ByVal Length As Integer) As Boolean
        'Fehlerfall, negativer Offset
        If Offset < 0 Then Return False

        'Default Value fuer Einzelaufruf
        If Length < 0 Then
            Length = OtherArray.Length - Offset
            'Fehlerfall, zu wenig Daten
            If Length <= 0 Then Return False
        End If

        If OtherArray.Length = 0 Then
            If Length > 0 Then Return False
            Return True
        End If

        'Prueft ob die Laenge groesser ist als die Binarylaenge
        If StartAt + Length > mv_Array.Length Then
            'Fehlerfall, Zugriff jenseits von Listenende
            [Error].Raise(-2147221500, "", _ObjectName & "", StartAt.ToString & ";" & Offset.ToString & ";" & Length.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            Return False
        End If

        Array.Copy(OtherArray, Offset, mv_Array, StartAt, Length)
        Return True
    End Function

    Public Overridable Function setSByteArray(ByVal StartAt As Integer, ByVal NewArray() As SByte, Optional ByVal Length As Integer = -1) As Boolean

        If Length < 0 Then Length = NewArray.Length

        If NewArray.Length = 0 Then
            If Length > 0 Then Return False
            Return True
        End If

        If StartAt + Length > mv_Array.Length Then
            [Error].Raise(-2147221500, "", _ObjectName & "", StartAt.ToString & ";" & Length.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            Return False
        End If

        'Daten kopieren
        Buffer.BlockCopy(NewArray, 0, mv_Array, StartAt, Length)
        Return True
    End Function

    Public Overridable Function setUShortArray(ByVal StartAt As Integer, ByVal NewArray() As UShort, Optional ByVal Length As Integer = -1) As Boolean
        If StartAt < 0 Then StartAt = 0
        If Length < 0 Then Length = NewArray.Length

        If mv_Array.Length > 0 Then
            'Daten kopieren
            If StartAt + (Length << 1) <= mv_Array.Length Then
                Return mv_oConv.setUShortArray(mv_Array, StartAt, NewArray, Length)
            End If

            'Fehlerfall, Zugriff auf Daten ueber Binaryende hinaus
            [Error].Raise(-2147221500, "", _ObjectName & "", StartAt.ToString & ";" & Length.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
        End If

        Return False
    End Function

    Public Overridable Function setShortArray(ByVal StartAt As Integer, ByVal NewArray() As Short, Optional ByVal Length As Integer = -1) As Boolean
        If StartAt < 0 Then StartAt = 0
        If Length < 0 Then Length = NewArray.Length

        If mv_Array.Length > 0 Then
            'Daten kopieren
            If StartAt + (Length << 1) <= mv_Array.Length Then
                Return mv_oConv.setShortArray(mv_Array, StartAt, NewArray, Length)
            End If

            'Fehlerfall, Zugriff auf Daten ueber Binaryende hinaus
            [Error].Raise(-2147221500, "", _ObjectName & "", StartAt.ToString & ";" & Length.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
        End If

        Return False
    End Function

    Public Overridable Function setUIntegerArray(ByVal StartAt As Integer, ByVal NewArray() As UInteger, Optional ByVal Length As Integer = -1) As Boolean
        If StartAt < 0 Then StartAt = 0
        If Length < 0 Then Length = NewArray.Length

        If mv_Array.Length > 0 Then
            'Daten kopieren
            If StartAt + (Length << 2) <= mv_Array.Length Then
                Return mv_oConv.setUIntegerArray(mv_Array, StartAt, NewArray, Length)
            End If

            'Fehlerfall, Zugriff auf Daten ueber Binaryende hinaus
            [Error].Raise(-2147221500, "", _ObjectName & "", StartAt.ToString & ";" & Length.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
        End If

        Return False
    End Function

    Public Overridable Function setIntegerArray(ByVal StartAt As Integer, ByVal NewArray() As Integer, Optional ByVal Length As Integer = -1) As Boolean
        If StartAt < 0 Then StartAt = 0
        If Length < 0 Then Length = NewArray.Length

        If mv_Array.Length > 0 Then
            'Daten kopieren
            If StartAt + (Length << 2) <= mv_Array.Length Then
                Return mv_oConv.setIntegerArray(mv_Array, StartAt, NewArray, Length)
            End If

            'Fehlerfall, Zugriff auf Daten ueber Binaryende hinaus
            [Error].Raise(-2147221500, "", _ObjectName & "", StartAt.ToString & ";" & Length.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
        End If

        Return False
    End Function

    Public Overridable Function setSingleArray(ByVal StartAt As Integer, ByVal NewArray() As Single, Optional ByVal Length As Integer = -1) As Boolean
        If StartAt < 0 Then StartAt = 0
        If Length < 0 Then Length = NewArray.Length

        If mv_Array.Length > 0 Then
            'Daten kopieren
            If StartAt + (Length << 2) <= mv_Array.Length Then
                Return mv_oConv.setSingleArray(mv_Array, StartAt, NewArray, Length)
            End If

            'Fehlerfall, Zugriff auf Daten ueber Binaryende hinaus
            [Error].Raise(-2147221500, "", _ObjectName & "", StartAt.ToString & ";" & Length.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
        End If

        Return False
    End Function

    Public Overridable Function setDoubleArray(ByVal StartAt As Integer, ByVal NewArray() As Double, Optional ByVal Length As Integer = -1) As Boolean
        If StartAt < 0 Then StartAt = 0
        If Length < 0 Then Length = NewArray.Length

        If mv_Array.Length > 0 Then
            'Daten kopieren
            If StartAt + (Length << 3) <= mv_Array.Length Then
                Return mv_oConv.setDoubleArray(mv_Array, StartAt, NewArray, Length)
            End If

            'Fehlerfall, Zugriff auf Daten ueber Binaryende hinaus
            [Error].Raise(-2147221500, "", _ObjectName & "", StartAt.ToString & ";" & Length.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
        End If

        Return False
    End Function

    'Einzelzugriff auf bestimmte Stellen
    Public Overridable Function getByte() As Byte
        Try
            Dim temp As Byte = mv_Array(mv_PositionCursor)
            mv_PositionCursor += 1
            Return temp
        Catch
            [Error].Raise(-2147221500, "", _ObjectName & "", mv_PositionCursor.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            mv_PositionCursor = mv_Array.Length
            Return CByte(0)
        End Try
    End Function

    Public Overridable Function getByte(ByVal StartAt As Integer) As Byte
        Try
            Dim temp As Byte = mv_Array(StartAt)
            Return temp
        Catch ex As IndexOutOfRangeException
            [Error].Raise(-2147221500, "", _ObjectName & "", StartAt.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            Return CByte(0)
        Catch ex As NullReferenceException
            [Error].Raise(-2147221500, "", _ObjectName & "", StartAt.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            Return CByte(0)
        End Try
    End Function

    Public Overridable Function getSByte() As SByte
        Dim Value As Byte
        Try
            Value = mv_Array(mv_PositionCursor)
        Catch ex As IndexOutOfRangeException
            [Error].Raise(-2147221500, "", _ObjectName & "", mv_PositionCursor.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            mv_PositionCursor = mv_Array.Length
            Return CType(0, SByte)
        End Try
        mv_PositionCursor += 1

        Select Case Value
            Case Is >= 128
                'In 2's complement aeinzelbyte ohne Vorzeichendarstellung umrechnen
                Value = (Not Value)
                Return CType(-CSByte(Value) - 1, SByte)
        End Select
        Return CType(Value, SByte)
    End Function

    Public Overridable Function getSByte(ByVal StartAt As Integer) As SByte
        Dim Value As Byte
        Try
            Value = mv_Array(StartAt)
        Catch ex As IndexOutOfRangeException
            [Error].Raise(-2147221500, "", _ObjectName & "", StartAt.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            Return CType(0, SByte)
        End Try

        Select Case Value
            Case Is >= 128
                'In 2's complement aeinzelbyte ohne Vorzeichendarstellung umrechnen
                Value = (Not Value)
                Return CType(-CSByte(Value) - 1, SByte)
        End Select
        Return CType(Value, SByte)
    End Function

    Public Overridable Function getUShort() As UShort
        Try
            Dim temp As UShort = mv_oConv.getUShort(mv_Array, mv_PositionCursor)
            mv_PositionCursor += 2
            Return temp
        Catch
            [Error].Raise(-2147221500, "", _ObjectName & "", mv_PositionCursor.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            mv_PositionCursor = mv_Array.Length
            Return CType(0, UShort)
        End Try
    End Function

    Public Overridable Function getUShort(ByVal StartAt As Integer) As UShort
        Try
            Dim temp As UShort = mv_oConv.getUShort(mv_Array, StartAt)
            Return temp
        Catch
            [Error].Raise(-2147221500, "", _ObjectName & "", StartAt.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            Return CType(0, UShort)
        End Try
    End Function

    Public Overridable Function getShort() As Short
        Try
            Dim temp As Short = mv_oConv.getShort(mv_Array, mv_PositionCursor)
            mv_PositionCursor += 2
            Return temp
        Catch
            [Error].Raise(-2147221500, "", _ObjectName & "", mv_PositionCursor.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            mv_PositionCursor = mv_Array.Length
            Return (0)
        End Try
    End Function

    Public Overridable Function getShort(ByVal StartAt As Integer) As Short
        Try
            Dim temp As Short = mv_oConv.getShort(mv_Array, StartAt)
            Return temp
        Catch
            [Error].Raise(-2147221500, "", _ObjectName & "", StartAt.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            Return (0)
        End Try
    End Function

    Public Overridable Function getUInteger() As UInteger
        Try
            Dim temp As UInteger = mv_oConv.getUInteger(mv_Array, mv_PositionCursor)
            mv_PositionCursor += 4
            Return temp
        Catch
            [Error].Raise(-2147221500, "", _ObjectName & "", mv_PositionCursor.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            mv_PositionCursor = mv_Array.Length
            Return (0)
        End Try
    End Function

    Public Overridable Function getUInteger(ByVal StartAt As Integer) As UInteger
        Try
            Dim temp As UInteger = mv_oConv.getUInteger(mv_Array, StartAt)
            Return temp
        Catch
            [Error].Raise(-2147221500, "", _ObjectName & "", StartAt.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            Return (0)
        End Try
    End Function

    Public Overridable Function getInteger() As Integer
        Try
            Dim temp As Integer = mv_oConv.getInteger(mv_Array, mv_PositionCursor)
            mv_PositionCursor += 4
            Return temp
        Catch
            [Error].Raise(-2147221500, "", _ObjectName & "", mv_PositionCursor.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            mv_PositionCursor = mv_Array.Length
            Return (0)
        End Try
    End Function

    Public Overridable Function getInteger(ByVal StartAt As Integer) As Integer
        Try
            Dim temp As Integer = mv_oConv.getInteger(mv_Array, StartAt)
            Return temp
        Catch
            [Error].Raise(-2147221500, "", _ObjectName & "", StartAt.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            Return (0)
        End Try
    End Function

    Public Overridable Function getSingle() As Single
        Try
            Dim temp As Single = mv_oConv.getSingle(mv_Array, mv_PositionCursor)
            mv_PositionCursor += 4
            Return temp
        Catch
            [Error].Raise(-2147221500, "", _ObjectName & "", mv_PositionCursor.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            mv_PositionCursor = mv_Array.Length
            Return (0)
        End Try
    End Function

    Public Overridable Function getSingle(ByVal StartAt As Integer) As Single
        Try
            Dim temp As Single = mv_oConv.getSingle(mv_Array, StartAt)
            Return temp
        Catch
            [Error].Raise(-2147221500, "", _ObjectName & "", StartAt.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            Return (0)
        End Try
    End Function

    Public Overridable Function getDouble() As Double
        Try
            Dim temp As Double = mv_oConv.getDouble(mv_Array, mv_PositionCursor)
            mv_PositionCursor += 8
            Return temp
        Catch
            [Error].Raise(-2147221500, "", _ObjectName & "", mv_PositionCursor.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            mv_PositionCursor = mv_Array.Length
            Return (0)
        End Try
    End Function

    Public Overridable Function getDouble(ByVal StartAt As Integer) As Double
        Try
            Dim temp As Double = mv_oConv.getDouble(mv_Array, StartAt)
            Return temp
        Catch
            [Error].Raise(-2147221500, "", _ObjectName & "", StartAt.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            Return (0)
        End Try
    End Function

    Public Overridable Function setByte(ByVal Value As Byte) As Boolean
        Try
            mv_Array(mv_PositionCursor) = Value
            mv_PositionCursor += 1
        Catch
            [Error].Raise(-2147221500, "", _ObjectName & "", mv_PositionCursor.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            mv_PositionCursor = mv_Array.Length
            Return (False)
        End Try

        Return True
    End Function

    Public Overridable Function setByte(ByVal StartAt As Integer, ByVal Value As Byte) As Boolean
        Try
            mv_Array(StartAt) = Value
        Catch
            [Error].Raise(-2147221500, "", _ObjectName & "", StartAt.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            Return (False)
        End Try

        Return True
    End Function

    Public Overridable Function setSByte(ByVal StartAt As Integer, ByVal Value As SByte) As Boolean
        'Von Einserkomplement-Positive Zahlen arbeiten

        Select Case True

                'Wenn nicht Bin7= 0 dann nicht 2's complement as Einserkomplement
            Case StartAt > -1 And StartAt < mv_Array.Length
                Select Case Math.Sign(Value)
                    Case 0
                        mv_Array(StartAt) = 0
                    Case 1
                        mv_Array(StartAt) = CByte(Value)
                    Case -1
                        mv_Array(StartAt) = CByte(CByte(Math.Abs(Value + 1)) Xor &HFF)
                End Select

            Case Else
                [Error].Raise(-2147221500, "", _ObjectName & "", StartAt.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
                Return False
        End Select

        Return True
    End Function

    Public Overridable Function setSByte(ByVal Value As SByte) As Boolean
        'Von 2complement in eine positive Zahl umwandeln

        Select Case True
                'Wenn nicht Bin7= 0 dann nicht 2's complement as Einserkomplement
            Case mv_PositionCursor > -1 And mv_PositionCursor < mv_Array.Length
                Select Case Math.Sign(Value)
                    Case 0
                        mv_Array(mv_PositionCursor) = 0
                    Case 1
                        mv_Array(mv_PositionCursor) = CByte(Value)
                    Case -1
                        mv_Array(mv_PositionCursor) = CByte(CByte(Math.Abs(Value + 1)) Xor &HFF)
                End Select

            Case Else
                [Error].Raise(-2147221500, "", _ObjectName & "", mv_PositionCursor.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
                mv_PositionCursor = mv_Array.Length
                Return False
        End Select

        mv_PositionCursor += 1
        Return True
    End Function

    Public Overridable Function setUShort(ByVal Value As UShort) As Boolean
        If mv_oConv.setUShort(mv_Array, mv_PositionCursor, Value) Then
            'Es kann notwendig sein -1 zu erhalten
            mv_PositionCursor += 2
            Return True
        Else
            [Error].Raise(-2147221500, "", _ObjectName & "", mv_PositionCursor.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            mv_PositionCursor = mv_Array.Length
            Return (False)
        End If
    End Function

    Public Overridable Function setUShort(ByVal StartAt As Integer, ByVal Value As UShort) As Boolean
        If mv_oConv.setUShort(mv_Array, StartAt, Value) Then
            Return True
        Else
            [Error].Raise(-2147221500, "", _ObjectName & "", StartAt.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            Return (False)
        End If
    End Function

    Public Overridable Function setShort(ByVal Value As Short) As Boolean
        If mv_oConv.setShort(mv_Array, mv_PositionCursor, Value) Then
            'Es kann notwendig sein -1 zu erhalten
            mv_PositionCursor += 2
            Return True
        Else
            [Error].Raise(-2147221500, "", _ObjectName & "", mv_PositionCursor.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            mv_PositionCursor = mv_Array.Length
            Return (False)
        End If
    End Function

    Public Overridable Function setShort(ByVal StartAt As Integer, ByVal Value As Short) As Boolean
        If mv_oConv.setShort(mv_Array, StartAt, Value) Then
            Return True
        Else
            [Error].Raise(-2147221500, "", _ObjectName & "", StartAt.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            Return (False)
        End If
    End Function

    Public Overridable Function setUInteger(ByVal Value As UInteger) As Boolean
        If mv_oConv.setUInteger(mv_Array, mv_PositionCursor, Value) Then
            'Es kann notwendig sein -1 zu erhalten
            mv_PositionCursor += 4
            Return True
        Else
            [Error].Raise(-2147221500, "", _ObjectName & "", mv_PositionCursor.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            mv_PositionCursor = mv_Array.Length
            Return (False)
        End If
    End Function

    Public Overridable Function setUInteger(ByVal StartAt As Integer, ByVal Value As UInteger) As Boolean
        If mv_oConv.setUInteger(mv_Array, StartAt, Value) Then
            Return True
        Else
            [Error].Raise(-2147221500, "", _ObjectName & "", StartAt.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            Return (False)
        End If
    End Function

    Public Overridable Function setInteger(ByVal Value As Integer) As Boolean
        If mv_oConv.setInteger(mv_Array, mv_PositionCursor, Value) Then
            'Es kann notwendig sein -1 zu erhalten
            mv_PositionCursor += 4
            Return True
        Else
            [Error].Raise(-2147221500, "", _ObjectName & "", mv_PositionCursor.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            mv_PositionCursor = mv_Array.Length
            Return (False)
        End If
    End Function

    Public Overridable Function setInteger(ByVal StartAt As Integer, ByVal Value As Integer) As Boolean
        If mv_oConv.setInteger(mv_Array, StartAt, Value) Then
            Return True
        Else
            [Error].Raise(-2147221500, "", _ObjectName & "", StartAt.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            Return (False)
        End If
    End Function

    Public Overridable Function setSingle(ByVal Value As Single) As Boolean
        If mv_oConv.setSingle(mv_Array, mv_PositionCursor, Value) Then
            'Es kann notwendig sein -1 zu erhalten
            mv_PositionCursor += 4
            Return True
        Else
            [Error].Raise(-2147221500, "", _ObjectName & "", mv_PositionCursor.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            mv_PositionCursor = mv_Array.Length
            Return (False)
        End If
    End Function

    Public Overridable Function setSingle(ByVal StartAt As Integer, ByVal Value As Single) As Boolean
        If mv_oConv.setSingle(mv_Array, StartAt, Value) Then
            Return True
        Else
            [Error].Raise(-2147221500, "", _ObjectName & "", StartAt.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            Return (False)
        End If
    End Function

    Public Overridable Function setDouble(ByVal Value As Double) As Boolean
        If mv_oConv.setDouble(mv_Array, mv_PositionCursor, Value) Then
            'Es kann notwendig sein -1 zu erhalten
            mv_PositionCursor += 8
            Return True
        Else
            [Error].Raise(-2147221500, "", _ObjectName & "", mv_PositionCursor.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            mv_PositionCursor = mv_Array.Length
            Return (False)
        End If
    End Function

    Public Overridable Function setDouble(ByVal StartAt As Integer, ByVal Value As Double) As Boolean
        If mv_oConv.setDouble(mv_Array, StartAt, Value) Then
            Return True
        Else
            [Error].Raise(-2147221500, "", _ObjectName & "", StartAt.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            Return (False)
        End If
    End Function

    'String mit Speichern
    Public Overridable Function setString(ByVal Value As String) As Boolean
        Try
            'Encoding fuer String bestimmen
            mv_PositionCursor += _TextConvert.GetBytes(Value, 0, Value.Length, mv_Array, mv_PositionCursor)
            Return True
        Catch ex As Exception
            [Error].Raise(-2147221500, "", _ObjectName & "", mv_PositionCursor.ToString & ";" & Value.Length.ToString)
            'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            Return False
        End Try
    End Function

    Public Overridable Function setString(ByVal StartAt As Integer,
                                          ByVal Value As String,
                                          Optional ByVal CharacterCount As Integer = -1) As Boolean
        Try
            If String.IsNullOrEmpty(Value) Then Return False
            If CharacterCount = -1 Then
                CharacterCount = Value.Length
            ElseIf CharacterCount > Value.Length Then
                CharacterCount = Value.Length
            End If

            'Encoding fuer String bestimmen
            _TextConvert.GetBytes(Value, 0, CharacterCount, mv_Array, StartAt)
            Return True
        Catch ex As Exception
            [Error].Raise(-2147221500, "", _ObjectName & "", StartAt.ToString & ";" & Value.Length.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            Return False
        End Try
    End Function

    Public Overridable Function setString(ByVal TextEncoding As System.Text.Encoding,
                                          ByVal StartAt As Integer,
                                          ByVal Value As String,
                                          Optional ByVal CharacterCount As Integer = -1) As Boolean
        Try
            If String.IsNullOrEmpty(Value) Then Return False
            If TextEncoding Is Nothing Then TextEncoding = _TextConvert
            If CharacterCount = -1 Then
                CharacterCount = Value.Length
            ElseIf CharacterCount > Value.Length Then
                CharacterCount = Value.Length
            End If

            'Encoding fuer String bestimmen
            TextEncoding.GetBytes(Value, 0, CharacterCount, mv_Array, StartAt)
            Return True
        Catch ex As Exception
            [Error].Raise(-2147221500, "", _ObjectName & "", StartAt.ToString & ";" & Value.Length.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            Return False
        End Try
    End Function

    Public Overridable Function GetCodedStringLen(ByVal Value As String) As Integer
        Dim temp As Integer
        Try
            temp = _TextConvert.GetByteCount(Value)
        Catch ex As NullReferenceException
            temp = Value.Length
        End Try
        Return temp
    End Function

    Public Overridable Function IndexOf(ByVal Value As Char, ByVal StartAt As Integer) As Integer

        'Determine Encodings
        Dim EncoderFallack As System.Text.EncoderFallback = _TextConvert.EncoderFallback
        Dim DecoderFallBack As System.Text.DecoderFallback = _TextConvert.DecoderFallback

        Dim tempArr() As Byte
        Try

            Dim tempEnc As System.Text.Encoding = System.Text.Encoding.GetEncoding(_TextConvert.CodePage,
                                                       New System.Text.EncoderReplacementFallback(""),
                                                       New System.Text.DecoderReplacementFallback(""))
            'Create a byte array for the char
            tempArr = tempEnc.GetBytes(CStr(Value))

            'Char not encodable, nothing to search
            Select Case System.Text.Encoding.Default.GetString(tempArr)
                Case "" : [Error].Raise(-2147221498, "", _ObjectName & "", StartAt.ToString)
                    Return -1
            End Select

        Catch ex As Exception
            [Error].Raise(-2147221498, "", _ObjectName & "", StartAt.ToString)
            Return -1
        End Try

        If StartAt < 0 Then StartAt = 0

        If StartAt >= mv_Array.Length Then
            [Error].Raise(-2147221500, "", _ObjectName & "", StartAt.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            Return -1
        End If

        'Search
        Return Me.IndexOf(tempArr, StartAt)
    End Function

    Public Function IndexOf(ByVal Value As Byte, ByVal StartAt As Integer) As Integer
        Return Array.IndexOf(Of Byte)(mv_Array, Value, StartAt)
    End Function

    ''' <summary>
    ''' Searches the complete binary for the given content.
    ''' Example: 00000000000 searching 0001 begginig always with the first zero.
    '''          Not the second, as it seems logical. Because this matches the last zero, which seams like a wrong result.
    ''' </summary>
    ''' <param name="Value"></param>
    ''' <param name="StartAt"></param>
    ''' <returns></returns>
    Public Function IndexOf(ByVal Value As Byte(), ByVal StartAt As Integer) As Integer

        If Value Is Nothing Then Return -1
        If Value.Length = 0 Then Return -1

        Dim Start As Integer = StartAt
        Dim FirstValue As Byte = Value(0)

        Do
            'Find Byte
            Dim Found As Integer = Array.IndexOf(Of Byte)(mv_Array, FirstValue, Start)
            If Found = -1 Then Return -1
            If Found + Value.Length > mv_Array.Length Then Return -1

            'Match complete
            Dim a As Integer = 0
            For Position As Integer = Found To Found + Value.Length - 1
                If Value(a) <> mv_Array(Position) Then
                    Start = Found + 1
                    If Start < mv_Array.Length Then Continue Do
                    Return -1
                End If
                a += 1
            Next

            Return Found
        Loop
    End Function

    Public Overridable Function LastIndexOf(ByVal Value As Char, ByVal StartAt As Integer) As Integer

        If StartAt < 0 Then StartAt = 0

        If StartAt >= mv_Array.Length Then
            [Error].Raise(-2147221500, "", _ObjectName & "", StartAt.ToString) 'Lesen des naechsten Wertes ueber das Binary Ende hinaus.
            Return -1
        End If
        Return Array.LastIndexOf(Of Byte)(mv_Array, CByte(AscW(Value) And 255), StartAt)
    End Function

    Public Overridable Function SearchPattern(ByVal StartAt As Integer,
                                              ByVal EndAt As Integer,
                                              ByVal pattern() As Byte) As Integer

        Dim patternMatch As Boolean = False
        Dim arr() As Byte = pattern

        If StartAt = -1 Then StartAt = 0
        If EndAt = -1 Then EndAt = mv_Array.Length - 1

        For Index As Integer = StartAt To EndAt

            'Erstes Byte vergleichen
            If mv_Array(Index) = arr(0) Then

                'Passt das Muster noch in das Binary?
                If Index + arr.Length <= mv_Array.Length Then

                    'Restliche Bytes abgleichen
                    patternMatch = True
                    For Offset As Integer = 1 To UBound(arr)
                        If mv_Array(Index + Offset) <> arr(Offset) Then
                            patternMatch = False
                            Exit For
                        End If
                    Next

                    If patternMatch Then
                        arr = Nothing
                        Return Index
                    End If
                End If
            End If
        Next

        arr = Nothing
        Return -1
    End Function

    Public Overridable Function SearchPattern(ByVal StartAt As Integer, ByVal EndAt As Integer, ByVal pattern As Binary) As Integer
        Return Me.SearchPattern(StartAt, EndAt, pattern.getByteArray(0, pattern.Count))
    End Function

    Public Overridable Function SearchPattern(ByVal StartAt As Integer, ByVal EndAt As Integer, ByVal pattern As Byte) As Integer
        Return Me.SearchPattern(StartAt, EndAt, New Byte() {pattern})
    End Function

    Public Overridable Function SearchPatternRev(ByVal StartAt As Integer, ByVal EndAt As Integer, ByVal pattern As Binary) As Integer
        Return Me.SearchPatternRev(StartAt, EndAt, pattern.getByteArray(0, pattern.Count))
    End Function

    Public Overridable Function SearchPatternRev(ByVal StartAt As Integer, ByVal EndAt As Integer, ByVal pattern() As Byte) As Integer
        Dim patternMatch As Boolean = False

        If StartAt = -1 Then StartAt = 0
        If EndAt = -1 Then EndAt = mv_Array.GetUpperBound(0)
        If EndAt >= mv_Array.Length Then EndAt = mv_Array.GetUpperBound(0)

        For Index As Integer = EndAt To StartAt Step -1

            'Erstes Byte vergleichen
            If mv_Array(Index) = pattern(0) Then

                'Passt das Muster noch in das Binary?
                If Index + pattern.Length <= mv_Array.Length Then

                    'Restliche Bytes abgleichen
                    patternMatch = True
                    For Offset As Integer = 1 To pattern.GetUpperBound(0)
                        If mv_Array(Index + Offset) <> pattern(Offset) Then
                            patternMatch = False
                            Exit For
                        End If
                    Next

                    If patternMatch Then Return Index
                End If
            End If
        Next

        Return -1

    End Function

    Public Function SearchPatternRev(ByVal StartAt As Integer, ByVal EndAt As Integer, ByVal pattern As Byte) As Integer
        Return Me.SearchPatternRev(StartAt, EndAt, New Byte() {pattern})
    End Function

    'Zugriff auf interne Routinen und Sonstiges
    Public Overridable Function toArray() As Byte()
        Return mv_Array
    End Function

    Public Overridable Function [Stream]() As System.IO.Stream
        Return New System.IO.MemoryStream(mv_Array)
    End Function

    Public Overridable Function MD5() As Byte()
        If mv_Array Is Nothing OrElse mv_Array.Length = 0 Then Return New Byte() {}

        Dim MD5Signatur() As Byte
        Using MD5Handler As New System.Security.Cryptography.MD5CryptoServiceProvider
            MD5Signatur = MD5Handler.ComputeHash(mv_Array)
        End Using

        Return MD5Signatur
    End Function

    Public Overridable Function MD5String() As String
        If mv_Array Is Nothing OrElse mv_Array.Length = 0 Then Return ""

        Dim Signatur As String
        Using MD5Handler As New System.Security.Cryptography.MD5CryptoServiceProvider
            Signatur = ConvertByteArray2HexString(MD5Handler.ComputeHash(mv_Array))
        End Using

        Return Signatur
    End Function

    Public Shared Function ConvertByteArray2HexString(ByVal par_ParaArray() As Byte) As String
        If par_ParaArray Is Nothing OrElse par_ParaArray.Length = 0 Then Return ""

        Dim str_Para As New System.Text.StringBuilder(par_ParaArray.Length << 1)
        For i As Integer = 0 To par_ParaArray.GetUpperBound(0)
            str_Para.Append(par_ParaArray(i).ToString("x2"))
        Next
        Return str_Para.ToString
    End Function

    Public Overridable Function CompareTo(other As Binary) As Integer Implements IComparable(Of Binary).CompareTo
        'gleiche groesse vergleichen, von unten herauf
        'erste abweichung feststellen und zurueckgeben

        If other Is Nothing Then Return 1

        If other.Count < mv_Array.Length Then Return 1
        If other.Count > mv_Array.Length Then Return -1
        If other.Count = 0 AndAlso mv_Array.Length = 0 Then Return 0

        'Auf Gleichheit pruefen
        For Index As Integer = 0 To mv_Array.GetUpperBound(0)

            Dim arrMe As Byte = mv_Array(Index)
            Dim arrOther As Byte = other.getByte(Index)

            Select Case arrMe
                'No concern if equal, continue iteration
                Case arrOther
                    'The Real Value is Bigger than the Define
                Case Is > arrOther : Return 1
                    'The Real Value is Smaller than the Define
                Case Is < arrOther : Return -1
            End Select

        Next

        Return 0
    End Function

    Public Overridable Function CompareToWithList(ByVal other As Binary) As String
        'Listet alle abweichenden Bytes und unterschiedliche Laengen auf

        Dim OutputList As New System.Text.StringBuilder
        If other Is Nothing Then
            OutputList.AppendLine("Nothing to compare")
            Return OutputList.ToString
        End If

        Dim Max As Integer = Math.Min(mv_Array.GetUpperBound(0), other.Count - 1)
        For index As Integer = 0 To Max
            Dim b1 As Byte = mv_Array(index)
            Dim b2 As Byte = other.getByte(index)
            Select Case b1
                Case b2
                Case Else
                    OutputList.AppendLine(index.ToString & ";" & b1.ToString & "," & b2)
            End Select
        Next

        If mv_Array.Length > other.Count Then
            OutputList.AppendLine("Length " & mv_Array.Length.ToString & " <> " & other.Count & "(")
        End If

        If mv_Array.Length < other.Count Then
            OutputList.AppendLine("Length " & mv_Array.Length.ToString & " <> " & other.Count & "(")
        End If

        Return OutputList.ToString

    End Function

End Class
