Namespace RenraRia.Picture

    ''' <summary>
    ''' Holds information on an Exif tag prior to parsing.
    ''' </summary>
    ''' <remarks>This is used when saving a file with metadata.</remarks>
    <DebuggerDisplay("FastTag({Tag}): Type={ValueType}, Length={Length}")>
    Public Class FastTag
        ''' <summary>
        ''' The metadata tag.
        ''' </summary>
        Public Tag As ExifTag
        ''' <summary>
        ''' The data type of the value.
        ''' </summary>
        Public ValueType As TIFF_IFDType
        ''' <summary>
        ''' The length of the value array. This corresponds to the count
        ''' member of the IFD entry.
        ''' </summary>
        ''' <remarks>
        ''' The total number of bytes of this field (Length * TypeLength) are
        ''' contained in the ValueOffset if more than 4 otherwise it contains the value.
        ''' </remarks>
        Public Length As UInt32
        ''' <summary>
        ''' The offset of the value. This is set after all tags and directories have
        ''' been processed.
        ''' </summary>
        Public ValueOffset As UInt32
        ''' <summary>
        ''' The offset into the file where the tag is. This is saved after all the directory
        ''' information has been parsed, before the main data is written. Marks the location
        ''' of the 4 byte offset to the value data.
        ''' </summary>
        Public TagOffset As Long
        ''' <summary>
        ''' Returns true if the data is an offset, otherwise the data is the value.
        ''' </summary>
        Public Function IsOffset() As Boolean
            ' An IFD entry has a 4 byte value field. A value whose bytes fit in it is stored
            ' inline, otherwise the field holds an offset. For example, 4 ASCII bytes are inline
            ' but 5 need an offset, and 2 SHORTs are inline but 3 need one.
            Select Case ValueType
                Case TIFF_IFDType.TIFF_BYTE, TIFF_IFDType.TIFF_UNDEFINED, TIFF_IFDType.TIFF_ASCII, TIFF_IFDType.TIFF_SBYTE, TIFF_IFDType.TIFF_UTF8 : If Length > 4 Then Return True
                Case TIFF_IFDType.TIFF_SHORT, TIFF_IFDType.TIFF_SSHORT : If Length > 2 Then Return True
                Case TIFF_IFDType.TIFF_LONG, TIFF_IFDType.TIFF_SLONG, TIFF_IFDType.TIFF_IFD, TIFF_IFDType.TIFF_FLOAT : If Length > 1 Then Return True
                ' These types take 8 bytes even for a single value, so they never fit inline.
                Case TIFF_IFDType.TIFF_DOUBLE, TIFF_IFDType.TIFF_RATIONAL, TIFF_IFDType.TIFF_SRATIONAL : Return True
            End Select
            ' A count of zero, a value that fits, or an unlisted type all land here and count as
            ' inline.
            Return False
        End Function
        ''' <summary>
        ''' Returns the length in bytes of the bytes used by the given IFD type.
        ''' </summary>
        Public Function TypeLength() As Integer
            Select Case ValueType
                Case TIFF_IFDType.TIFF_BYTE, TIFF_IFDType.TIFF_SBYTE, TIFF_IFDType.TIFF_ASCII, TIFF_IFDType.TIFF_UNDEFINED, TIFF_IFDType.TIFF_UTF8 : Return 1
                Case TIFF_IFDType.TIFF_SHORT, TIFF_IFDType.TIFF_SSHORT : Return 2
                Case TIFF_IFDType.TIFF_LONG, TIFF_IFDType.TIFF_SLONG, TIFF_IFDType.TIFF_FLOAT, TIFF_IFDType.TIFF_IFD : Return 4
                Case TIFF_IFDType.TIFF_RATIONAL, TIFF_IFDType.TIFF_SRATIONAL, TIFF_IFDType.TIFF_DOUBLE : Return 8
                Case Else : Return 0
            End Select
        End Function
        ''' <summary>
        ''' Returns the length in bytes of the bytes used by the given IFD type.
        ''' </summary>
        ''' <param name="ValueType">The IDF value type.</param>
        Public Shared Function TypeLength(ValueType As TIFF_IFDType) As Integer
            Select Case ValueType
                Case TIFF_IFDType.TIFF_BYTE, TIFF_IFDType.TIFF_SBYTE, TIFF_IFDType.TIFF_ASCII, TIFF_IFDType.TIFF_UNDEFINED, TIFF_IFDType.TIFF_UTF8 : Return 1
                Case TIFF_IFDType.TIFF_SHORT, TIFF_IFDType.TIFF_SSHORT : Return 2
                Case TIFF_IFDType.TIFF_LONG, TIFF_IFDType.TIFF_SLONG, TIFF_IFDType.TIFF_FLOAT, TIFF_IFDType.TIFF_IFD : Return 4
                Case TIFF_IFDType.TIFF_RATIONAL, TIFF_IFDType.TIFF_SRATIONAL, TIFF_IFDType.TIFF_DOUBLE : Return 8
                Case Else : Return 0
            End Select
        End Function
        ''' <summary>
        ''' Returns the width in bytes of the bytes used by the Value type.
        ''' </summary>
        Public Function Width() As UInt32
            Select Case ValueType
                Case TIFF_IFDType.TIFF_SBYTE, TIFF_IFDType.TIFF_BYTE, TIFF_IFDType.TIFF_ASCII, TIFF_IFDType.TIFF_UNDEFINED, TIFF_IFDType.TIFF_UTF8 : Return 1
                Case TIFF_IFDType.TIFF_SSHORT, TIFF_IFDType.TIFF_SHORT : Return 2
                Case TIFF_IFDType.TIFF_SLONG, TIFF_IFDType.TIFF_LONG, TIFF_IFDType.TIFF_FLOAT, TIFF_IFDType.TIFF_IFD : Return 4
                Case TIFF_IFDType.TIFF_DOUBLE, TIFF_IFDType.TIFF_RATIONAL _
                    , TIFF_IFDType.TIFF_SRATIONAL : Return 8
                ' Unlike TypeLength, an unlisted type gives 1 here, so Width is never zero.
                Case Else : Return 1
            End Select
        End Function
        ''' <summary>
        ''' Returns the length in bytes of the tag data.
        ''' </summary>
        Public Function DataLength() As UInt32
            If IsOffset() = True Then
                ' This calls the shared overload, so both TypeLength versions must stay in step.
                ' An unlisted type gives 0 bytes.
                DataLength = CUInt(TypeLength(ValueType)) * Length
                Dim h As UInt32 = DataLength
                ' Rounds odd sizes up to even so the next value starts on a word boundary. For
                ' example, 5 ASCII bytes give 6.
                DataLength += (h And 1UI)
            Else
                ' Inline values need no separate data area.
                Return 0
            End If
        End Function
    End Class

    ''' <summary>
    ''' For writing temporary data when generating the output byte array.
    ''' </summary>
    Public Class FastTagTemp
        Inherits FastTag
        Public Value As Object
        Public Sub New()
            ' MaxValue means the offset has not been assigned yet. It is replaced once the
            ' directories are laid out.
            ValueOffset = UInt32.MaxValue
            TagOffset = Long.MaxValue
        End Sub
    End Class

End Namespace
