' UNI_Tag holds one tag entry (tag, value type and value) and turns it into bytes. Length gives
' the element count, Width gives either a per-element size or a whole byte size, and
' Write2ByteArray sizes a TiffStruct buffer from their product in the requested byte order, then
' writes the value according to its runtime type. TiffContainer is an abstract base that declares
' byte order, IFD, maker-note and ICC access for concrete containers. It also keeps a dirty flag
' whose reading and writing can be extended by callbacks installed from outside, and raises
' IsChanged whenever the flag is set to true.
Namespace RenraRia.Picture
	Public Class UNI_Tag

		Public Tag As ExifTag
		Public ValueType As TIFF_IFDType
		Public Value As Object

		Public Function Length() As UInt32
			Select Case ValueType
				' For arrays the element count is returned; for a Binary the byte count is rounded
				' up to whole elements; any other non-null value counts as one element.
				Case TIFF_IFDType.BYTE, TIFF_IFDType.SHORT To TIFF_IFDType.IFD
					Dim tmp As Object = Value
					If tmp Is Nothing Then Return 0
					Dim arr As Array = TryCast(Value, Array)
					If arr IsNot Nothing Then
						Select Case ValueType
                            Case TIFF_IFDType.BYTE, TIFF_IFDType.UNDEFINED
                                Return CType(Value, Byte()).Length
                            Case TIFF_IFDType.SHORT
                                Return CType(Value, UInt16()).Length
                            Case TIFF_IFDType.LONG
                                ' A LONG value may hold either UInt32 values or IFDs, so the
                                ' UInt32 cast is tried first and IFD() is the fallback.
                                Dim tmp2 As UInt32() = TryCast(Value, UInt32())
                                If tmp2 IsNot Nothing Then
                                    Dim len As Integer = CType(Value, UInt32()).Length
                                    Return len
                                Else
                                    Return CType(Value, IFD()).Length
                                End If
                            Case TIFF_IFDType.IFD
                                Return CType(Value, IFD()).Length
                            Case TIFF_IFDType.RATIONAL
                                Return CType(Value, Types.Bruch_UINT()).Length
                            Case TIFF_IFDType.DOUBLE
                                Return CType(Value, Double()).Length
                            Case TIFF_IFDType.SBYTE
                                Return CType(Value, SByte()).Length
                            Case TIFF_IFDType.SSHORT
                                Return CType(Value, Short()).Length
                            Case TIFF_IFDType.SLONG
                                Return CType(Value, Integer()).Length
                            Case TIFF_IFDType.SRATIONAL
                                Return CType(Value, Types.Bruch_INT()).Length
                            Case TIFF_IFDType.FLOAT
                                Return CType(Value, Single()).Length
                            Case Else
                                Return CType(Value, Object()).Length
                        End Select
					Else
						Dim tmp2 As Binary = TryCast(Value, Binary)
						If tmp2 IsNot Nothing Then
							Dim bin As Binary = CType(Value, Binary)
                            Select Case ValueType
                                Case TIFF_IFDType.BYTE, TIFF_IFDType.SBYTE, TIFF_IFDType.UNDEFINED
                                    Return bin.Count
                                Case TIFF_IFDType.ASCII, TIFF_IFDType.UTF8
                                    ' The extra 1 reserves room for the terminating null of a text
                                    ' value.
                                    Return bin.Count + 1
                                Case TIFF_IFDType.SHORT, TIFF_IFDType.SSHORT
                                    ' Rounds up to whole elements, e.g. 5 bytes as SHORT gives
                                    ' (5+1)>>1 = 3.
                                    Return (bin.Count + 1) >> 1
                                Case TIFF_IFDType.LONG, TIFF_IFDType.SLONG, TIFF_IFDType.IFD, TIFF_IFDType.FLOAT
                                    Return (bin.Count + 3) >> 2
                                Case TIFF_IFDType.RATIONAL, TIFF_IFDType.SRATIONAL, TIFF_IFDType.DOUBLE
                                    Return (bin.Count + 7) >> 3
                                Case Else
                                    Return bin.Count
                            End Select
						Else
							' A non-array, non-Binary value such as a single number counts as one
							' element.
							Return 1
						End If
					End If
				Case TIFF_IFDType.ASCII
					If Value Is Nothing Then Return 0
					' The count is characters plus a terminator, e.g. "abc" gives 4.
					Return CStr(Value).Length + 1
				Case TIFF_IFDType.UTF8
					If Value Is Nothing Then Return 0
					' Counts encoded bytes rather than characters, e.g. "é" gives 2 + 1 = 3.
					Return System.Text.Encoding.UTF8.GetByteCount(CStr(Value)) + 1
				Case Else
					If Value Is Nothing Then Return 0
					Return 1
			End Select
		End Function

		''' <summary>
		''' For IFD, MakerNotes, IFD() and Binary values the result is a total byte size; for other
		''' values it is the byte size of one element, which Write2ByteArray multiplies by Length.
		''' </summary>
		Public Function Width() As UInt32
			Dim Size As UInt32

			If (True) Then
				If (TypeOf (Value) Is IFD) Then
					Size = CType(Value, IFD).DataLength()
					' Size And 1 is 1 only for odd sizes, so 13 becomes 14 and 14 stays 14.
					Return CUInt(Size + (Size And 1))
				End If
			End If
			If (True) Then
				If (TypeOf (Value) Is MakerNotes) Then
					Size = CType(Value, MakerNotes).DataLength()
					Return CUInt(Size + (Size And 1))
				End If
			End If
			If (True) Then
				If (TypeOf (Value) Is IFD()) Then
					Size = 0
					For i As Integer = 0 To CType(Me.Value, IFD()).GetUpperBound(0)
						Size += CType(Value, IFD())(i).DataLength()
					Next
                    ' The sum of the IFD data lengths plus 4 bytes for each IFD, e.g. two IFDs of
                    ' 10 and 20 bytes give 30 + 8 = 38.
                    Return Size + CUInt(CType(Value, IFD()).Length << 2)
                End If
            End If
			If (True) Then
				If (TypeOf (Value) Is Binary) Then
					Select Case CType(Value, Binary).Count
						Case Is <= 4
							' A Binary of at most 4 bytes reports a width of 0.
							Return 0
						Case Else
							Size = CType(Value, Binary).Count
							' Longer Binary data is rounded up to an even byte count, e.g. 7
							' becomes 8.
							Return Size + (Size And 1)
					End Select
				End If
			End If

			' Element sizes follow the type, e.g. RATIONAL and DOUBLE take 8 bytes and SHORT takes
			' 2.
			Select Case Me.ValueType
				Case TIFF_IFDType.BYTE, TIFF_IFDType.SBYTE, TIFF_IFDType.UNDEFINED
					Return 1
				Case TIFF_IFDType.ASCII, TIFF_IFDType.UTF8
					Return 1
				Case TIFF_IFDType.SHORT, TIFF_IFDType.SSHORT
					Return 2
				Case TIFF_IFDType.FLOAT, TIFF_IFDType.LONG, TIFF_IFDType.SLONG, TIFF_IFDType.IFD
					Return 4
				Case TIFF_IFDType.RATIONAL, TIFF_IFDType.SRATIONAL, TIFF_IFDType.DOUBLE
					Return 8
			End Select

			Return 1
		End Function

		Public Function Write2ByteArray(ByVal ByteOrder As String) As Byte()
			Try
				Dim data As New TiffStruct()
				data.ByteOrder = ByteOrder
				Dim size As UInt32 = Length()

				' The buffer is presized to count times width; the branches below may resize it
				' again or skip it.
				data.Resize(size * Width())
				' VarType gives Object for class instances and, for arrays, VariantType.Array
				' combined with the element type, so arrays fall into the "> VariantType.Array"
				' branch.
				Dim vt As Microsoft.VisualBasic.VariantType = VarType(Value)

				Select Case vt

					Case VariantType.Object
						' An IFD is written as a single 4-byte address (ReadAddress), not as its
						' contents.
						If Not (TypeOf (Value) Is IFD) Then
							If Not (TypeOf (Value) Is MakerNotes) Then
								If Not (TypeOf (Value) Is Binary) Then
                                    data.Write(ValueType, 0, Value, size)
                                Else
                                    ' Binary content is returned as raw bytes and skips the buffer
                                    ' and its byte order.
                                    Return CType(Value, Binary).getByteArray(0, -1)
                                End If
                            Else
                                Dim mn As MakerNotes = CType(Value, MakerNotes)
                                ' Maker notes replace the presized buffer with their own data
                                ' length before writing themselves at offset 0.
                                data.Resize(mn.DataLength())
                                mn.Write(data, 0)
                                mn = Nothing
                            End If
                        Else
                            data.Resize(4)
                            data.WriteLONG(0, CType(Value, IFD).ReadAddress)
                        End If

                    Case Is > VariantType.Array

                        ' An empty array writes nothing.
                        If CType(Value, Array).Length > 0 Then
                            If TypeOf (Value) Is IFD() Then
                                Dim val_ifd As IFD() = CType(Value, IFD())
                                Dim last As Integer = val_ifd.GetUpperBound(0)
                                ' A single IFD gets a 4-byte slot holding its address.
                                If (last = 0) Then
                                    data.Resize(4)
                                    Dim first As IFD = CType(Value, IFD())(0)
                                    data.WriteLONG(0, first.ReadAddress)
                                    first = Nothing
                                ElseIf (last > -1) Then
                                    Dim index As UInt32 = 0

                                    ' Several IFDs get 4 bytes each, e.g. 3 IFDs give 12 bytes,
                                    ' with addresses at offsets 0, 4 and 8.
                                    data.Resize(CType(val_ifd.Length << 2, UInt32))
                                    For i = 0 To val_ifd.GetUpperBound(0)
                                        Dim tmp As IFD = CType(Value, IFD())(i)
                                        data.WriteLONG(index, tmp.ReadAddress)
                                        index += 4UI
                                        tmp = Nothing
                                    Next
                                End If
                                val_ifd = Nothing
                            Else
                                data.Write(ValueType, 0, Value, size)
                            End If
                        End If

                    Case VariantType.String
                        ' A null character is appended, and the count written is the characters
                        ' plus that terminator.
                        data.Write(ValueType, 0, CStr(Value) & vbNullChar, CStr(Value).Length + 1)

                    Case Else
                        data.Write(ValueType, 0, Value, size)

                End Select
                Return data.Data().getByteArray(0, -1)

            Catch
                ' Any exception during sizing or writing yields an empty array instead of
                ' propagating.
                Return New Byte() {}
            End Try
        End Function

	End Class

	''' <summary>
	''' Subclasses supply the image-format-specific members, while dirty tracking is shared here.
	''' </summary>
	Public MustInherit Class TiffContainer
        Public MustOverride Property ByteOrder As String
        Public MustOverride Function GetIFDByDef(ByVal p As IFDPos) As IFD
		Public MustOverride ReadOnly Property MakerNotes As MakerNotes
		Public MustOverride Function ExifCreate() As Boolean
		Public MustOverride Property UseICCProfile As Boolean
		Public MustOverride Function ICCExists() As Boolean
        Public MustOverride Property ICCData As Binary

        Public MustOverride Function Width() As Integer
        Public MustOverride Function Height() As Integer

		Public Delegate Sub IsChangedEventHandler()
		Public Event IsChanged As IsChangedEventHandler

		Public MustOverride Property UseEXIF3UTFTagTypes As Boolean

        Public [Error] As New ErrorContainer("Container")
        ''' <summary>
        ''' While _Intern is True the Dirty setter ignores every assignment and raises no event.
        ''' </summary>
        Protected _Intern As Boolean = False
        Protected _Dirty As Boolean = False
        ''' <summary>
        ''' The default is a no-op, so the Dirty setter can call it without a null check.
        ''' </summary>
        Private _SetDirty As Action(Of Boolean) = Sub()
        End Sub
        ''' <summary>
        ''' The default returns False, so Dirty then reflects only _Dirty.
        ''' </summary>
        Private _IsDirty As Func(Of Boolean) = Function() False

        Public Overridable Property Dirty As Boolean
            Get
                ' Or (not OrElse) evaluates the callback on every read, even when _Dirty is
                ' already True.
                Return _Dirty Or _IsDirty()
            End Get
            Set(ByVal value As Boolean)
                If Not _Intern Then
                    _Dirty = value
                    _SetDirty(value)
                    ' IsChanged is raised only when marking dirty, not when clearing the flag.
                    If value Then
                        RaiseEvent IsChanged()
                    End If
                End If
            End Set
        End Property

        Public Sub SetIsDirtyFunction(ByVal newina As Func(Of Boolean))
            ' Passing Nothing restores the default that always reports False.
            If (newina IsNot Nothing) Then
                _IsDirty = newina
            Else
                _IsDirty = Function() False
            End If
        End Sub

        Public Sub SetChangeDirtyFunction(ByVal newina As Action(Of Boolean))
            ' Passing Nothing restores the no-op default.
            If (newina IsNot Nothing) Then
                _SetDirty = newina
            Else
                _SetDirty = Sub()
                End Sub
            End If
        End Sub

    End Class
End Namespace
