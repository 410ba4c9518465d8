Imports System.IO
Imports RenraRia.Types

Namespace RenraRia.Picture

    ''' <summary>
    ''' TIFF-Struktur (Exif) direkt aus einem Datenstrom: gelesen werden nur die Verzeichnisse (IFDs) mit ihren Einträgen
    ''' (<see cref="FastTag"/>), die Werte erst auf Anfrage. Ein geänderter Wert wird an seiner Stelle im Strom
    ''' überschrieben (gleicher Typ, nicht länger als der alte), die Datei wird nicht neu aufgebaut.
    ''' </summary>
    Public Class FastTIFF
        Implements IDisposable

        Protected _Stream As Stream
        Protected _FileName As String
        Protected _IDName As String
        Protected _Start As Long                ' Position des TIFF-Kopfes im Strom
        Protected _Intel As Boolean = True      ' Byte-Anordnung "II"
        Protected _Pages As New List(Of FastIFD)
        Private _OwnsStream As Boolean

        ''' <param name="Stream">Datenstrom, der an der Position des TIFF-Kopfes steht</param>
        ''' <param name="FileName">Name der Datei (nur zur Anzeige)</param>
        ''' <param name="IDName">Name der Struktur (z.B. "EXIF")</param>
        Public Sub New(ByVal Stream As Stream, ByVal FileName As String, ByVal IDName As String, Optional ByVal OwnsStream As Boolean = False)
            _Stream = Stream
            _OwnsStream = OwnsStream
            _FileName = FileName
            _IDName = IDName
            _Start = Stream.Position
            Dim head As Byte() = ReadBytes(0, 8)
            If head.Length < 8 Then Throw New InvalidDataException("TIFF header missing")
            If head(0) = &H49 AndAlso head(1) = &H49 Then
                _Intel = True
            ElseIf head(0) = &H4D AndAlso head(1) = &H4D Then
                _Intel = False
            Else
                Throw New InvalidDataException("No TIFF byte order")
            End If
            Dim offset As UInteger = ToUInt32(head, 4)
            Dim seen As New HashSet(Of UInteger)
            While offset <> 0 AndAlso seen.Add(offset) AndAlso _Start + offset < _Stream.Length
                Dim ifd As New FastIFD(Me, offset)
                _Pages.Add(ifd)
                offset = ifd.NextOffset
            End While
        End Sub

        ''' <summary>Öffnet eine TIFF-Datei (auch RAW); Writeable: Werte dürfen zurückgeschrieben werden.</summary>
        Public Shared Function Open(ByVal FileName As String, ByVal Writeable As Boolean) As FastTIFF
            Dim s As New FileStream(FileName, FileMode.Open, If(Writeable, FileAccess.ReadWrite, FileAccess.Read), If(Writeable, FileShare.Read, FileShare.ReadWrite))
            Try
                Return New FastTIFF(s, FileName, "TIFF", True)
            Catch
                s.Dispose()
                Throw
            End Try
        End Function

        Public ReadOnly Property FileName As String
            Get
                Return _FileName
            End Get
        End Property

        Public ReadOnly Property IDName As String
            Get
                Return _IDName
            End Get
        End Property

        ''' <summary>Byte-Anordnung: "II" (Intel) oder "MM" (Motorola)</summary>
        Public ReadOnly Property ByteOrder As String
            Get
                Return If(_Intel, "II", "MM")
            End Get
        End Property

        Public ReadOnly Property PageCount As Integer
            Get
                Return _Pages.Count
            End Get
        End Property

        Public ReadOnly Property Page(ByVal Number As Integer) As FastIFD
            Get
                If Number < 0 OrElse Number >= _Pages.Count Then Return Nothing
                Return _Pages(Number)
            End Get
        End Property

        ''' <summary>Das Verzeichnis einer Position: Seite, Exif-, GPS- oder Interoperabilitäts-IFD; Nothing, wenn es fehlt.</summary>
        Public Function GetIFDByDef(ByVal Position As IFDPos) As FastIFD
            Select Case Position
                Case IFDPos.ExifIFD
                    Return SubIFD(Page(0), ExifTag.ExifIFDPointer)
                Case IFDPos.GPSIFD
                    Return SubIFD(Page(0), ExifTag.GPSInfoIFDPointer)
                Case IFDPos.IOPIFD
                    Return SubIFD(GetIFDByDef(IFDPos.ExifIFD), ExifTag.InteroperabilityIFDPointer)
                Case Is >= IFDPos.Page0
                    Return Page(Position)
            End Select
            Return Nothing
        End Function

        Private Shared Function SubIFD(ByVal Parent As FastIFD, ByVal Pointer As ExifTag) As FastIFD
            If Parent Is Nothing OrElse Not Parent.TagExists(Pointer) Then Return Nothing
            Dim l As FastIFD() = CType(Parent.Value(Pointer, True, 0), FastIFD())
            If l Is Nothing OrElse l.Length = 0 Then Return Nothing
            Return l(0)
        End Function

#Region "Strom"

        ''' <summary>Liest Bytes ab einem Offset relativ zum TIFF-Kopf.</summary>
        Friend Function ReadBytes(ByVal Offset As Long, ByVal Count As Integer) As Byte()
            Dim b(Count - 1) As Byte
            _Stream.Position = _Start + Offset
            Dim n As Integer = 0
            While n < Count
                Dim r As Integer = _Stream.Read(b, n, Count - n)
                If r <= 0 Then Exit While
                n += r
            End While
            If n < Count Then ReDim Preserve b(n - 1)
            Return b
        End Function

        ''' <summary>Schreibt Bytes ab einem Offset relativ zum TIFF-Kopf.</summary>
        Friend Sub WriteBytes(ByVal Offset As Long, ByVal Data As Byte())
            _Stream.Position = _Start + Offset
            _Stream.Write(Data, 0, Data.Length)
            _Stream.Flush()
        End Sub

        Friend Function ToUInt16(ByVal b As Byte(), ByVal i As Integer) As UShort
            If _Intel Then Return CUShort(b(i) Or (CInt(b(i + 1)) << 8))
            Return CUShort((CInt(b(i)) << 8) Or b(i + 1))
        End Function

        Friend Function ToUInt32(ByVal b As Byte(), ByVal i As Integer) As UInteger
            If _Intel Then Return CUInt(b(i)) Or (CUInt(b(i + 1)) << 8) Or (CUInt(b(i + 2)) << 16) Or (CUInt(b(i + 3)) << 24)
            Return (CUInt(b(i)) << 24) Or (CUInt(b(i + 1)) << 16) Or (CUInt(b(i + 2)) << 8) Or CUInt(b(i + 3))
        End Function

        ''' <summary>Bytes einer Zahl in der Byte-Anordnung der Struktur.</summary>
        Friend Function GetBytes(ByVal Value As ULong, ByVal Size As Integer) As Byte()
            Dim b(Size - 1) As Byte
            For i As Integer = 0 To Size - 1
                Dim v As Byte = CByte((Value >> (8 * i)) And &HFFUL)
                If _Intel Then b(i) = v Else b(Size - 1 - i) = v
            Next
            Return b
        End Function

#End Region

        Public Sub Dispose() Implements IDisposable.Dispose
            If _OwnsStream AndAlso _Stream IsNot Nothing Then _Stream.Dispose()
            _Stream = Nothing
            GC.SuppressFinalize(Me)
        End Sub
    End Class

    ''' <summary>
    ''' Ein Verzeichnis (IFD) einer <see cref="FastTIFF"/>: die Einträge, Werte gelesen auf Anfrage.
    ''' </summary>
    Public Class FastIFD

        Protected _Root As FastTIFF
        Protected _Offset As UInteger
        Protected _NextOffset As UInteger
        Protected _Tags As New List(Of FastTag)

        Friend Sub New(ByVal Root As FastTIFF, ByVal Offset As UInteger)
            _Root = Root
            _Offset = Offset
            Dim cnt As Byte() = Root.ReadBytes(Offset, 2)
            If cnt.Length < 2 Then Exit Sub
            Dim n As Integer = Root.ToUInt16(cnt, 0)
            Dim entries As Byte() = Root.ReadBytes(Offset + 2L, n * 12 + 4)
            For i As Integer = 0 To n - 1
                Dim p As Integer = i * 12
                If p + 12 > entries.Length Then Exit For
                Dim t As New FastTag With {
                    .Tag = CType(Root.ToUInt16(entries, p), ExifTag),
                    .ValueType = CType(Root.ToUInt16(entries, p + 2), TIFF_IFDType),
                    .Length = Root.ToUInt32(entries, p + 4),
                    .TagOffset = Offset + 2L + p + 8}
                t.ValueOffset = If(t.IsOffset, Root.ToUInt32(entries, p + 8), 0UI)
                _Tags.Add(t)
            Next
            If entries.Length >= n * 12 + 4 Then _NextOffset = Root.ToUInt32(entries, n * 12)
        End Sub

        ''' <summary>Die Struktur, zu der das Verzeichnis gehört</summary>
        Public ReadOnly Property Root As FastTIFF
            Get
                Return _Root
            End Get
        End Property

        Friend ReadOnly Property NextOffset As UInteger
            Get
                Return _NextOffset
            End Get
        End Property

        Public Function Tags() As FastTag()
            Return _Tags.ToArray
        End Function

        Public Function Tag(ByVal TagNr As ExifTag) As FastTag
            Return _Tags.Find(Function(t) t.Tag = TagNr)
        End Function

        Public Function TagExists(ByVal TagNr As ExifTag) As Boolean
            Return Tag(TagNr) IsNot Nothing
        End Function

        ' Position der Daten eines Eintrags relativ zum TIFF-Kopf
        Private Shared Function DataOffset(ByVal Entry As FastTag) As Long
            Return If(Entry.IsOffset, CLng(Entry.ValueOffset), Entry.TagOffset)
        End Function

        ''' <summary>Wert eines Eintrags: Text, Zahl, Bruch oder (bei mehreren) ein Feld davon; Nothing, wenn er fehlt.</summary>
        Public Function Value(ByVal TagNr As ExifTag) As Object
            Dim t As FastTag = Tag(TagNr)
            If t Is Nothing Then Return Nothing
            Dim data As Byte() = _Root.ReadBytes(DataOffset(t), CInt(t.Length) * Math.Max(t.TypeLength, 1))
            Select Case t.ValueType
                Case TIFF_IFDType.TIFF_ASCII, TIFF_IFDType.TIFF_UTF8
                    Dim enc As System.Text.Encoding = If(t.ValueType = TIFF_IFDType.TIFF_UTF8, System.Text.Encoding.UTF8, System.Text.Encoding.GetEncoding(1252))
                    ' der Text endet am Abschluss, den der Schreiber der Einträge setzt (IFDTag), oder am ersten NUL
                    Return enc.GetString(data).Split(New String() {qi.gdo(ChrW(1))}, StringSplitOptions.None)(0).Split(ChrW(0))(0)
                Case TIFF_IFDType.TIFF_BYTE, TIFF_IFDType.TIFF_UNDEFINED, TIFF_IFDType.TIFF_SBYTE
                    Return data
            End Select
            Dim values As New List(Of Object)
            For i As Integer = 0 To CInt(t.Length) - 1
                Dim p As Integer = i * t.TypeLength
                If p + t.TypeLength > data.Length Then Exit For
                Select Case t.ValueType
                    Case TIFF_IFDType.TIFF_SHORT : values.Add(_Root.ToUInt16(data, p))
                    Case TIFF_IFDType.TIFF_SSHORT : values.Add(CShort(_Root.ToUInt16(data, p) - If(_Root.ToUInt16(data, p) > Short.MaxValue, 65536, 0)))
                    Case TIFF_IFDType.TIFF_LONG, TIFF_IFDType.TIFF_IFD : values.Add(_Root.ToUInt32(data, p))
                    Case TIFF_IFDType.TIFF_SLONG : values.Add(BitConverter.ToInt32(BitConverter.GetBytes(_Root.ToUInt32(data, p)), 0))
                    Case TIFF_IFDType.TIFF_RATIONAL : values.Add(New Bruch_UINT(_Root.ToUInt32(data, p), _Root.ToUInt32(data, p + 4)))
                    Case TIFF_IFDType.TIFF_SRATIONAL
                        values.Add(New Bruch_INT(BitConverter.ToInt32(BitConverter.GetBytes(_Root.ToUInt32(data, p)), 0),
                                                 BitConverter.ToInt32(BitConverter.GetBytes(_Root.ToUInt32(data, p + 4)), 0)))
                    Case TIFF_IFDType.TIFF_FLOAT : values.Add(BitConverter.ToSingle(BitConverter.GetBytes(_Root.ToUInt32(data, p)), 0))
                    Case TIFF_IFDType.TIFF_DOUBLE
                        values.Add(BitConverter.Int64BitsToDouble(CLng(_Root.ToUInt32(data, p + If(_Root.ByteOrder = "II", 4, 0))) << 32 Or _Root.ToUInt32(data, p + If(_Root.ByteOrder = "II", 0, 4))))
                    Case Else : Return data
                End Select
            Next
            If values.Count = 1 Then Return values(0)
            Return values.ToArray
        End Function

        ''' <summary>
        ''' Wert eines Eintrags, als Unterverzeichnis(se) gelesen (SubIFD = True: die Werte sind Offsets von IFDs) oder
        ''' als Feld der Einzelwerte; Index -1: alle, sonst nur der eine.
        ''' </summary>
        Public Function Value(ByVal TagNr As ExifTag, ByVal SubIFD As Boolean, ByVal Index As Integer) As Object
            Dim v As Object = Value(TagNr)
            If v Is Nothing Then Return Nothing
            Dim items As Object() = If(TypeOf v Is Object(), CType(v, Object()), New Object() {v})
            If Index >= 0 Then
                If Index >= items.Length Then Return Nothing
                items = New Object() {items(Index)}
            End If
            If Not SubIFD Then Return items
            Return (From o In items Select New FastIFD(_Root, CUInt(o))).ToArray
        End Function

        ''' <summary>
        ''' Ändert den Wert eines Eintrags an seiner Stelle im Strom: gleicher Typ, Texte höchstens so lang wie der
        ''' Platz des alten Wertes (der Rest wird mit NUL gefüllt).
        ''' </summary>
        ''' <param name="Index">Nummer des Einzelwertes (bei Texten 0)</param>
        ''' <param name="Create">Einen fehlenden Eintrag anlegen (das geht an seiner Stelle nicht: dann Fehler)</param>
        Default Public WriteOnly Property Item(ByVal TagNr As ExifTag, ByVal Index As Integer, ByVal Create As Boolean) As Object
            Set(value As Object)
                Dim t As FastTag = Tag(TagNr)
                If t Is Nothing Then Throw New ArgumentException("Tag " & TagNr.ToString & " does not exist")
                Dim offset As Long = DataOffset(t)
                Select Case t.ValueType
                    Case TIFF_IFDType.TIFF_ASCII, TIFF_IFDType.TIFF_UTF8
                        Dim text As String = If(TypeOf value Is Date, Picture.ConvertDateToExifDateTime(CDate(value)), CStr(value))
                        Dim enc As System.Text.Encoding = If(t.ValueType = TIFF_IFDType.TIFF_UTF8, System.Text.Encoding.UTF8, System.Text.Encoding.GetEncoding(1252))
                        Dim b As Byte() = enc.GetBytes(text)
                        If b.Length > t.Length Then Throw New ArgumentException("Value longer than the room of the tag")
                        Dim room(CInt(t.Length) - 1) As Byte
                        Array.Copy(b, room, b.Length)
                        _Root.WriteBytes(offset, room)
                    Case TIFF_IFDType.TIFF_BYTE, TIFF_IFDType.TIFF_UNDEFINED, TIFF_IFDType.TIFF_SBYTE
                        Dim b As Byte() = If(TypeOf value Is Byte(), CType(value, Byte()), New Byte() {CByte(value)})
                        If TypeOf value Is Byte() Then
                            If b.Length > t.Length Then Throw New ArgumentException("Value longer than the room of the tag")
                            _Root.WriteBytes(offset, b)
                        Else
                            _Root.WriteBytes(offset + Index, b)
                        End If
                    Case TIFF_IFDType.TIFF_SHORT, TIFF_IFDType.TIFF_SSHORT
                        _Root.WriteBytes(offset + Index * 2L, _Root.GetBytes(CULng(CLng(value) And &HFFFFL), 2))
                    Case TIFF_IFDType.TIFF_LONG, TIFF_IFDType.TIFF_SLONG
                        _Root.WriteBytes(offset + Index * 4L, _Root.GetBytes(CULng(CLng(value) And &HFFFFFFFFL), 4))
                    Case TIFF_IFDType.TIFF_RATIONAL, TIFF_IFDType.TIFF_SRATIONAL
                        Dim num, den As Long
                        If TypeOf value Is Bruch_UINT Then
                            num = CType(value, Bruch_UINT).Numerator : den = CType(value, Bruch_UINT).Denominator
                        ElseIf TypeOf value Is Bruch_INT Then
                            num = CType(value, Bruch_INT).Numerator : den = CType(value, Bruch_INT).Denominator
                        Else
                            Dim f As New Bruch_UINT(CDbl(value))
                            num = f.Numerator : den = f.Denominator
                        End If
                        _Root.WriteBytes(offset + Index * 8L, _Root.GetBytes(CULng(num And &HFFFFFFFFL), 4))
                        _Root.WriteBytes(offset + Index * 8L + 4, _Root.GetBytes(CULng(den And &HFFFFFFFFL), 4))
                    Case Else
                        Throw New NotSupportedException("Type " & t.ValueType.ToString & " is not written in place")
                End Select
            End Set
        End Property
    End Class

End Namespace
