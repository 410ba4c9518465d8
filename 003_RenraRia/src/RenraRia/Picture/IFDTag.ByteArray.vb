' Turns a tag's stored value into raw TIFF bytes or into a typed array, and gives the tag a
' display name. Both serializing functions build a TiffStruct buffer in the root's byte order,
' sized Length * Width. They then branch on the runtime VarType of mv_Value: a nested IFD or IFD
' array becomes 4-byte addresses, maker notes write themselves, Binary data passes its bytes
' through, and a string gets one extra character. Write2ByteArray returns that buffer, while
' ValueBySpecialIFDTypeArray reads it back as elements of a requested TIFF type.
Option Strict On
Option Explicit On
Option Infer Off

Imports RenraRia.Types
Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices

Namespace RenraRia.Picture
Partial Public Class IFDTag
    Implements System.ICloneable

#Region "Definitions"
#End Region
#Region "Functions"
    ''' <summary>
    ''' Serializes the value to bytes in the root's byte order; the result length is Length * Width
    ''' unless a branch below resizes the buffer.
    ''' </summary>
    Public Overloads Function Write2ByteArray() As Byte()
        Try
            ' The byte order comes from Root so the bytes match the endianness of the rest of the
            ' file.
            Dim ts As New TiffStruct With {.ByteOrder = Root.ByteOrder}
            Dim Length As UInteger = Me.Length
            ' Pre-sizing for the general case, e.g. Length 3 with Width 2 gives a 6-byte buffer;
            ' the sub-IFD and maker-note branches replace this size.
            ts.Resize(Length * Width)
            ' A class instance reports vbObject, while an array reports vbArray plus its element
            ' type, which is why arrays are matched with "> vbArray".
            Select Case VarType(mv_Value)
                Case vbObject
                    'Zuerst testen ob es sich um ein Array handelt, da diese auch als Object gespeichert sind
                    Dim subifd As IFD = TryCast(mv_Value, IFD)
                    ' A nested IFD is written as its 4-byte address from ReadAddress, not as its
                    ' contents.
                    If subifd IsNot Nothing Then
                        ts.Resize(4)
                        ts.WriteLONG(0UI, DirectCast(mv_Value, IFD).ReadAddress)
                    Else
                        Dim notes As MakerNotes = TryCast(mv_Value, MakerNotes)
                        If notes IsNot Nothing Then
                            With DirectCast(mv_Value, MakerNotes)
                                ' The buffer is sized to the notes' own DataLength before they
                                ' write themselves at offset 0.
                                ts.Resize(.DataLength)
                                .Write(ts, 0UI)
                            End With
                        Else
                            Dim ansibin As Binary = TryCast(mv_Value, Binary)
                            ' Binary data skips the buffer and is returned straight from
                            ' getByteArray(0, -1).
                            If ansibin IsNot Nothing Then Return DirectCast(mv_Value, Binary).getByteArray(0, -1)
                            ts.Write(ValueType, 0UI, mv_Value, Length)
                        End If
                    End If
                Case Is > vbArray
                    ' An empty array writes nothing, so the buffer stays as the Length * Width
                    ' resize left it.
                    If DirectCast(mv_Value, Array).Length = 0 Then Exit Select
                    'Daten in den RAW-Puffer schreiben
                    Dim subifds() As IFD = TryCast(mv_Value, IFD())
                    If subifds IsNot Nothing Then
                        Dim UB As Integer = subifds.GetUpperBound(0)
                        'Anzahl der Subifds berechnen und zum Schreiben in den RAW-Puffer vorbereiten
                        Select Case UB
                            ' A single sub-IFD gives one 4-byte address at offset 0.
                            Case 0
                                'So ist es zwar behaft auf einen Fehler aber mein bestes und schnelles Workaroud ;-)
                                ts.Resize(4)
                                ts.WriteLONG(0UI, DirectCast(mv_Value, IFD())(0).ReadAddress)
                            ' Several sub-IFDs take 4 bytes each, so the buffer is Length << 2;
                            ' three IFDs give 12 bytes with addresses at offsets 0, 4 and 8.
                            Case Is > -1
                                Dim Adr As UInteger = 0
                                ts.Resize(CUInt(subifds.Length << 2))
                                For i As Integer = 0 To subifds.GetUpperBound(0)
                                    ts.WriteLONG(Adr, DirectCast(mv_Value, IFD())(i).ReadAddress)
                                    Adr += 4UI
                                Next
                        End Select
                    Else
                        ts.Write(ValueType, 0UI, mv_Value, Length)
                    End If
                Case vbString
                    ' Strings are written with one extra character appended and a count of length
                    ' + 1, so "abc" is written with a count of 4.
                    ts.Write(ValueType, 0UI, CStr(mv_Value) + qi.gdo(ChrW(1)), CUInt(CStr(mv_Value).Length + 1))
                Case Else
                    ts.Write(ValueType, 0UI, mv_Value, Length)
            End Select
            'Rückgabe der Daten
            Return ts.Data.getByteArray(0, -1)
        Catch
            ' Any exception yields an empty array instead of propagating.
            Return New Byte() {}
        End Try
    End Function
    ''' <summary>
    ''' Builds the same buffer as Write2ByteArray, then reinterprets its bytes as an array of the
    ''' requested Type, with the element count taken from the buffer length shifted by the element
    ''' size.
    ''' </summary>
    Public Function ValueBySpecialIFDTypeArray(ByVal Type As TIFF_IFDType) As System.Array
        Try
            Dim tmp As System.Array
            Dim Length As UInteger
            Dim ts As New TiffStruct With {.ByteOrder = Root.ByteOrder}
            Length = Me.Length
            ts.Resize(Length * Width)
            Select Case VarType(mv_Value)
                Case vbObject
                    'Zuerst testen ob es sich um ein Array handelt, da diese auch als Object gespeichert sind
                    Dim subifd As IFD = TryCast(mv_Value, IFD)
                    If subifd IsNot Nothing Then
                        ts.Resize(4)
                        ts.WriteLONG(0UI, DirectCast(mv_Value, IFD).ReadAddress)
                    Else
                        Dim notes As MakerNotes = TryCast(mv_Value, MakerNotes)
                        If notes IsNot Nothing Then
                            With DirectCast(mv_Value, MakerNotes)
                                ts.Resize(.DataLength)
                                .Write(ts, 0UI)
                            End With
                        Else
                            Dim ansibin As Binary = TryCast(mv_Value, Binary)
                            If ansibin IsNot Nothing Then
                                ' Unlike Write2ByteArray, Binary bytes go into the buffer as BYTE
                                ' with their Count, so they can be read back as any type.
                                ts.Write(TIFF_IFDType.BYTE, 0UI, DirectCast(mv_Value, Binary).getByteArray(0, -1), CUInt(DirectCast(mv_Value, Binary).Count))
                            Else
                                ts.Write(ValueType, 0UI, mv_Value, Length)
                            End If
                        End If
                    End If
                Case Is > vbArray
                    If DirectCast(mv_Value, Array).Length = 0 Then Exit Select
                    'Daten in den RAW-Puffer schreiben
                    Dim subifds() As IFD = TryCast(mv_Value, IFD())
                    If subifds IsNot Nothing Then
                        Dim UB As Integer = subifds.GetUpperBound(0)
                        'Anzahl der Subifds berechnen und zum Schreiben in den RAW-Puffer vorbereiten
                        Select Case UB
                            Case 0
                                'So ist es zwar behaft auf einen Fehler aber mein bestes und schnelles Workaroud ;-)
                                ts.Resize(4)
                                ts.WriteLONG(0UI, DirectCast(mv_Value, IFD())(0).ReadAddress)
                            Case Is > -1
                                Dim Adr As UInteger = 0
                                ts.Resize(CUInt(subifds.Length << 2))
                                For i As Integer = 0 To subifds.GetUpperBound(0)
                                    ts.WriteLONG(Adr, DirectCast(mv_Value, IFD())(i).ReadAddress)
                                    Adr += 4UI
                                Next
                        End Select
                    Else
                        ts.Write(ValueType, 0UI, mv_Value, Length)
                    End If
                Case vbString
                    ts.Write(ValueType, 0UI, CStr(mv_Value) + qi.gdo(ChrW(1)), CUInt(CStr(mv_Value).Length + 1))
                Case Else
                    ts.Write(ValueType, 0UI, mv_Value, Length)
            End Select
            'Rückgabe der Daten
            Select Case Type
                ' Byte-like types return the raw buffer unchanged.
                Case TIFF_IFDType.BYTE, TIFF_IFDType.UNDEFINED : Return ts.Data.getByteArray(0, -1)
                Case TIFF_IFDType.ASCIIZ
                    ' Text is read over the whole buffer and split at NUL characters, so each
                    ' NUL-separated segment becomes one array element.
                    tmp = CStr(ts.Read(TIFF_IFDType.ASCIIZ, 0UI, CUInt(ts.Length))).Split(ChrW(0))
                    Return If(tmp Is Nothing, New String() {}, tmp)
                Case TIFF_IFDType.UTF8
                    tmp = CStr(ts.Read(TIFF_IFDType.UTF8, 0UI, CUInt(ts.Length))).Split(ChrW(0))
                    Return If(tmp Is Nothing, New String() {}, tmp)
                Case TIFF_IFDType.SHORT
                    ' Two bytes per element: a 6-byte buffer yields 3 UInt16 values.
                    tmp = CType(ts.Read(Type, 0UI, CUInt(ts.Length >> 1)), UInt16())
                    Return If(tmp Is Nothing, New UInt16() {}, tmp)
                Case TIFF_IFDType.LONG, TIFF_IFDType.SubIFD
                    ' Sub-IFD addresses are read like LONG values, four bytes each, so 12 bytes
                    ' yield 3 entries.
                    tmp = CType(ts.Read(Type, 0UI, CUInt(ts.Length >> 2)), UInt32())
                    Return If(tmp Is Nothing, New UInt32() {}, tmp)
                Case TIFF_IFDType.UFRAC
                    ' Fractions take 8 bytes each, so a 16-byte buffer yields 2 elements.
                    tmp = CType(ts.Read(Type, 0UI, CUInt(ts.Length >> 3)), Bruch_UINT())
                    Return If(tmp Is Nothing, New Bruch_UINT() {}, tmp)
                Case TIFF_IFDType.SBYTE
                    tmp = CType(ts.Read(Type, 0UI, CUInt(ts.Length)), SByte())
                    Return If(tmp Is Nothing, New SByte() {}, tmp)
                Case TIFF_IFDType.SSHORT
                    tmp = CType(ts.Read(Type, 0UI, CUInt(ts.Length >> 1)), Int16())
                    Return If(tmp Is Nothing, New Int16() {}, tmp)
                Case TIFF_IFDType.SLONG
                    tmp = CType(ts.Read(Type, 0UI, CUInt(ts.Length >> 2)), Int32())
                    Return If(tmp Is Nothing, New Int32() {}, tmp)
                Case TIFF_IFDType.SFRAC
                    tmp = CType(ts.Read(Type, 0UI, CUInt(ts.Length >> 3)), Bruch_INT())
                    Return If(tmp Is Nothing, New Bruch_INT() {}, tmp)
                Case TIFF_IFDType.FLOAT
                    tmp = CType(ts.Read(Type, 0UI, CUInt(ts.Length >> 2)), Single())
                    Return If(tmp Is Nothing, New Single() {}, tmp)
                Case TIFF_IFDType.DOUBLE
                    tmp = CType(ts.Read(Type, 0UI, CUInt(ts.Length >> 3)), Double())
                    Return If(tmp Is Nothing, New Double() {}, tmp)
                ' Any type without a case here returns Nothing.
                Case Else : Return Nothing
            End Select
        Catch
            ' A failure returns Nothing rather than an empty array, so callers must check for
            ' Nothing.
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Maps the tag number to a display name, with two values special-cased before the general enum
    ''' name.
    ''' </summary>
    Public Function TiffName() As String
        Select Case Tag
            ' Tag 0 gets the resource string for Invalid.
            Case CType(0, ExifTag) : Return IFD.ResourceString(IFD.ResourceIndex.Invalid)
            Case CType(&H8298, ExifTag) : Return qi.gdo("MakerNote")
            ' Enum.ToString gives the member name, or the plain number when no member has this
            ' value.
            Case Else : Return Tag.ToString
        End Select
    End Function
    Public Function GPSName() As String
        ' Reads the same numeric tag through GPSTag, so a value without a GPSTag member comes back
        ' as its number in text.
        Return CType(Tag, GPSTag).ToString
    End Function
#End Region

End Class
End Namespace
