' Describes one 12-byte TIFF directory entry and a stream that takes the bytes of a written
' bitmap. IFDEntry keeps tag, type and count as fields and holds the four value bytes in the
' machine's byte order. Read fills an entry from a byte array through a Convert that applies the
' file's byte order. Write puts an entry back through the shared IConvert, and the typed
' properties reinterpret the value bytes. BitmapReadDataStream can be written but not read or
' sought: reads return nothing, Seek reports the current position, and Length is the furthest
' position set so far, kept apart from the value passed to SetLength.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace RenraRia.Picture.ColorProfile

    Partial Public Class CMS

        Partial Public Class CMSBitmapData

            Implements IDisposable, ICloneable

            Partial Public Class TiffStreamHeader

                ''' <summary>
                ''' The explicit layout with Pack 1 and Size 12 gives the TIFF entry shape: tag at
                ''' offset 0, type at 2, count at 4 and the four value bytes at 8, with Data
                ''' marshalled as a fixed four-byte array.
                ''' </summary>
                <DebuggerDisplay("IFDEntry({Tag}): Length={Length}"),
                 StructLayout(LayoutKind.Explicit, Pack:=1, Size:=12)>
                Public Class IFDEntry

                    ''' <summary>
                    ''' http://en.wikipedia.org/wiki/TIFF#cite_note-24
                    ''' </summary>
                    <FieldOffset(0)> Public Tag As ExifTag

                    <FieldOffset(2)> Public Type As TIFF_IFDType

                    ''' <summary>
                    ''' Number of values of the given Type, not a byte count; Read compares it
                    ''' against 2 to decide whether the value bytes hold SHORT values.
                    ''' </summary>
                    <FieldOffset(4)> Public Length As UInteger

                    ''' <summary>
                    ''' If the value cannot be fitted into the data, it is used as a pointer/offset from
                    ''' the beginning of the file to the actual location of the data. The file is free to
                    ''' store this where it wishes, except that it must be located completely within the
                    ''' file, on a word boundary, and cannot overlap another boundary
                    ''' </summary>
                    <FieldOffset(8), MarshalAs(UnmanagedType.ByValArray, SizeConst:=4, ArraySubType:=UnmanagedType.U1)> Public Data As Byte()

                    ''' <summary>
                    ''' Shared by every entry: Write uses it for tag, type and count, and the
                    ''' SHORTValue setter uses it to pack values into a new buffer.
                    ''' </summary>
                    Public Shared oConvert As New IConvert()

                    Public Sub New()
                        ' Starts as four zero bytes so the getters and Write, which all touch four
                        ' bytes, work before Read or any setter runs.
                        Data = New Byte(4 - 1) {}
                    End Sub

                    Public Property Offset As Integer
                        Get
                            ' Same four bytes as LONGValue, read as a signed machine-order Int32.
                            Return BitConverter.ToInt32(Data, 0)
                        End Get
                        Set(value As Integer)
                            ' GetBytes of an Integer yields exactly four bytes, so Data keeps the
                            ' size that Write and the getters expect.
                            Data = BitConverter.GetBytes(value)
                        End Set
                    End Property

                    Public Property LONGValue As UInteger
                        Get
                            Return BitConverter.ToUInt32(Data, 0)
                        End Get
                        Set(value As UInteger)
                            Data = BitConverter.GetBytes(value)
                        End Set
                    End Property

                    Public Property SHORTValue As UShort()
                        Get
                            ' Two SHORT values share the value bytes: the first comes from bytes
                            ' 0-1, the second from bytes 2-3, both in machine order; with a count
                            ' of 1 the second is whatever the upper bytes hold.
                            Dim MyValue(2 - 1) As UShort
                            MyValue(0) = BitConverter.ToUInt16(Data, 0)
                            MyValue(1) = BitConverter.ToUInt16(Data, 2)
                            Return MyValue
                        End Get
                        Set(value As UShort())
                            ' Nothing or an empty array leaves Data as it was; otherwise Data is
                            ' replaced by a fresh four-byte buffer, so bytes from an earlier value
                            ' do not remain.
                            If value Is Nothing Then Exit Property
                            If value.Length <> 0 Then
                                Data = New Byte(3) {}
                                oConvert.setUShortArray(Data, 0, value, 2)
                            End If
                        End Set
                    End Property

                    ''' <summary>
                    ''' Serialises the entry into dest starting at index, which needs room for 12
                    ''' bytes: tag, type and count go through the shared converter, then the four
                    ''' value bytes follow.
                    ''' </summary>
                    Public Sub Write(dest As Byte(), index As Integer)
                        oConvert.setUShort(dest, index, Tag)
                        index += 2
                        oConvert.setUShort(dest, index, Type)
                        index += 2
                        oConvert.setUInteger(dest, index, Length)
                        index += 4

                        ' Copied verbatim, so the value bytes land in dest in the machine order
                        ' they are held in, whatever order the converter uses for the header
                        ' fields.
                        Array.Copy(Data, 0, dest, index, 4)
                    End Sub

                    ''' <summary>
                    ''' Counterpart of Write for an entry at index in source; Convert supplies the
                    ''' file's byte order, and index advances by the field widths 2, 2 and 4 before
                    ''' the value bytes.
                    ''' </summary>
                    Public Sub Read(source As Byte(), index As Integer, Convert As Convert)
                        Tag = DirectCast(Convert.getUShort(source, index), ExifTag)
                        index += 2
                        Type = DirectCast(Convert.getUShort(source, index), TIFF_IFDType)
                        index += 2
                        Length = Convert.getUInteger(source, index)
                        index += 4

                        ' The four value bytes are read in the file's byte order and kept in the
                        ' machine's byte order, which the getters use: one or two SHORT values stand
                        ' in the first bytes, anything else as one number.
                        If (Type = TIFF_IFDType.SHORT OrElse Type = TIFF_IFDType.SSHORT) AndAlso Length <= 2 Then
                            ' For example, a SHORT entry with count 1 has its value in the first
                            ' two file bytes; both halves are still read, and the value comes back
                            ' as SHORTValue(0).
                            SHORTValue = {Convert.getUShort(source, index), Convert.getUShort(source, index + 2)}
                        Else
                            ' A LONG value or an offset is read as one 32-bit number, and its
                            ' machine bytes are stored, so Offset and LONGValue return it
                            ' unchanged.
                            Data = BitConverter.GetBytes(Convert.getUInteger(source, index))
                        End If
                    End Sub

                End Class

            End Class

            Partial Public Class BitmapReadDataStream

                Inherits Stream

                Protected _BitmapdData As CMSBitmapData

                Protected _HeaderData As Byte() = New Byte(500 - 1) {}

                Protected _ProcessProgress As ProcessData

                Protected _CompleteLength As Long

                Protected _Tags As List(Of TiffStreamHeader.IFDEntry) = New List(Of TiffStreamHeader.IFDEntry)()

                Protected _TagCount As UInt16

                Protected _StripsOffsets As List(Of Long) = New List(Of Long)()

                Protected _StripLength As List(Of UInteger) = New List(Of UInteger)()

                Protected _IFDBoundPosition As Long() = New Long(2 - 1) {}

                Protected _StripValuePosition As Long() = New Long(2 - 1) {}

                Protected _StripOffsetPosition As Long() = New Long(2 - 1) {}

                Protected _DataPosition As Long() = New Long(2 - 1) {}

                Protected _DPIX As UInteger()
                Protected _DPIY As UInteger()
                Protected _DPIUnit As UInt16
                Protected _Convert As Convert

                ''' <summary>
                ''' Furthest position reached through the Position setter; reported as Length.
                ''' </summary>
                Protected _LastWritePos As Long = 0

                Protected _PhotometricInterpretation As Integer

                Protected _Transparency As Boolean

                ''' <summary>
                ''' Only the bitmap data is taken here; every other field keeps its initializer
                ''' value.
                ''' </summary>
                Public Sub New(ByVal bitmapData As CMSBitmapData)
                    _BitmapdData = bitmapData
                End Sub

                Protected _DataDelta As Long = 0

                Protected _IFDDelta As Long = 0

                Protected _Ready As Boolean = False
                Protected _Position As Long = 0

                Public Overrides ReadOnly Property CanRead As Boolean
                    Get
                        ' Read always returns 0 bytes, which callers take as the end of the
                        ' stream.
                        Return False
                    End Get
                End Property

                Public Overrides ReadOnly Property CanSeek As Boolean
                    Get
                        Return False
                    End Get
                End Property

                Public Overrides ReadOnly Property CanWrite As Boolean
                    Get
                        Return True
                    End Get
                End Property

                ''' <summary>
                ''' Flush does no work.
                ''' </summary>
                Public Overrides Sub Flush()

                End Sub

                Public Overrides ReadOnly Property Length As Long
                    Get
                        ' Length is the high-water mark of Position, not the value given to
                        ' SetLength.
                        Return _LastWritePos
                    End Get
                End Property

                Public Overrides Property Position As Long
                    Get
                        Return _Position
                    End Get
                    Set(ByVal value As Long)
                        _Position = value
                        ' Math.Max keeps Length from shrinking when Position moves back; setting
                        ' 100 and then 40 leaves Length at 100 and Position at 40.
                        _LastWritePos = Math.Max(_LastWritePos, _Position)
                    End Set
                End Property


                Public Overrides Function Read(ByVal buffer As Byte(), ByVal offset As Integer, ByVal count As Integer) As Integer
                    Return 0
                End Function

                Public Overrides Function Seek(ByVal offset As Long, ByVal origin As IO.SeekOrigin) As Long
                    ' Offset and origin are ignored, so the position never moves and the current
                    ' value is returned.
                    Return _Position
                End Function


                Public Overrides Sub SetLength(ByVal value As Long)
                    ' Only recorded in _CompleteLength; Length and Position are unaffected.
                    _CompleteLength = value
                End Sub

            End Class

        End Class

    End Class

End Namespace
