Imports RenraRia.Localization

Partial Public Class BASICResult
	Implements ILocalizationResource

#Region "Structures"

	' the token class: its Value and _Parent stand in BASICResult.Token.vb
	Partial Private Class Token

#Region "Post-processing"

		''' <summary>
		''' Reads a maker-note tag as Short values holding a count, picture and reference sizes, x
		''' and y offsets, and a 16-bit mask. It turns each point into centre coordinates in picture
		''' pixels, then formats all points, only the masked ones, or their numbers, depending on
		''' instruction. Missing or short data throws an ApplicationException.
		''' </summary>
		Private Function GetAFPoints(ByVal TiffTag As Object, ByVal instruction As Object) As String
			Dim ifdTag As RenraRia.Picture.IFDTag = Nothing, values As Short(), points As String(), halfWidth As Integer, halfHeight As Integer, count As Integer, secondValue As Integer, xOffset As Integer, yOffset As Integer, focusMask As Integer, scaleX As Double, scaleY As Double

			' Non-numeric tag ids are refused before any lookup, with _Resources(13) as the
			' message.
			If (IsNumeric(TiffTag) = False) Then Throw New ApplicationException("" & _Parent._Resources(13))

#Region "Retrieving IFD tag and its value"

			With _Parent.mv_ExifTranslateTags
				Try
					' Any failure while reaching the maker-note IFD or its tag is turned into an
					' ApplicationException, which EvaluateFunction converts into Nothing.
					ifdTag = .Root.GetIFDByDef(RenraRia.Picture.IFDPos.MakerNotesIFD).Tag(CType(TiffTag, RenraRia.Picture.ExifTag))
				Catch ex As Exception
					Throw New ApplicationException("" & _Parent._Resources(10))
				End Try
			End With

			If (ifdTag Is Nothing) Then Throw New ApplicationException("" & _Parent._Resources(10))

			values = ifdTag.Value

#End Region

#Region "Count of focus points"

			If ((values Is Nothing) OrElse (values.Length < 9)) Then Throw New ApplicationException("" & _Parent._Resources(10))

			count = values(0)

			' values(0) is the number of points. The array must hold 8 header values, two
			' coordinates per point and one mask value: a count of 3 needs 15 entries, with x at
			' 8–10, y at 11–13 and the mask at 14.
			If ((count < 0) OrElse (values.Length < 9 + (count << 1))) Then Throw New ApplicationException("" & _Parent._Resources(10))

			secondValue = values(1)
			xOffset = 8
			yOffset = 8 + count
			focusMask = values(8 + (count << 1))

#End Region

			' values are Short and / yields a Double, so a zero divisor gives Infinity or NaN
			' rather than an exception. Example: values(2) = 6000 over values(4) = 3000 gives
			' scaleX 2 and halfWidth 3000, so a stored x of -100 becomes 3000 - 200 = 2800.
			scaleX = values(2) / values(4)
			scaleY = values(3) / values(5)
			halfWidth = values(2) >> 1
			halfHeight = values(3) >> 1

			ReDim points(count - 1)

			For i As Integer = 0 To count - 1
				points(i) = "(" & halfWidth + Math.Round(values(xOffset + i) * scaleX) & "" & halfHeight + Math.Round(values(yOffset + i) * scaleY) & ")"
			Next

#Region "Parsing instruction"

			' The instruction is lower-cased before matching; an instruction that matches no case
			' returns an empty string.
			Select Case CStr(instruction).ToLower()
				Case ""
					For i As Integer = 0 To count - 1
						' Prefixes each point with _Resources(17) and its 1-based number.
						points(i) = _Parent._Resources(17) & "!" & (i + 1).ToString & "" & points(i)
					Next

					Return Join(points, "")
				Case ""
					If (count = 1) Then Return points(0)
					If (focusMask = 0) Then Return _Parent._Resources(16)
					Dim bit As Integer = 1, text As New System.Text.StringBuilder, last As Integer = 16

					' The mask is a single 16-bit value, so only the first 16 points are tested,
					' or all of them when there are fewer; bit 0 belongs to point 1.
					If (count < last) Then last = count
					last -= 1

					For i As Integer = 0 To last
						If ((focusMask And bit) <> 0) Then text.Append("" & points(i))
						bit <<= 1
					Next i

					Return text.ToString(2, text.Length - 2)
				Case ""
					If (count = 1) Then Return ""
					If (focusMask = 0) Then Return _Parent._Resources(16)
					Dim bit As Integer = 1, text As New System.Text.StringBuilder, last As Integer = 16

					If (count < last) Then last = count
					last -= 1

					For i As Integer = 0 To last
						' Lists the 1-based numbers of the points whose mask bit is set: mask 5
						' (binary 101) with three points yields points 1 and 3.
						If ((focusMask And bit) <> 0) Then text.Append("." & (i + 1).ToString)
						bit <<= 1
					Next i

					Return text.ToString(2, text.Length - 2)
				Case Else
					Return ""
			End Select

#End Region

		End Function

		''' <summary>
		''' Same approach as GetAFPoints, for areas that also carry a width and height. The count is
		''' read from values(2), and the mask is spread over several 16-bit words combined into one
		''' 64-bit value.
		''' </summary>
		Private Function GetAFAreas(ByVal TiffTag As Object, ByVal instruction As Object) As String
			Dim ifdTag As RenraRia.Picture.IFDTag = Nothing, values() As Short, words() As UShort, points() As String, selectedIndex As Integer, halfWidth As Integer, halfHeight As Integer, selectedPoint As String, blockCount As Integer, focusMask As ULong, shift As Integer, count As Integer, validCount As Integer, maskIndex As Integer, xOffset As Integer, yOffset As Integer, widthOffset As Integer, heightOffset As Integer, scaleX As Double, scaleY As Double

			If (IsNumeric(TiffTag) = False) Then Throw New ApplicationException("" & _Parent._Resources(13))

#Region "Retrieving IFD tag and its value"

			With _Parent.mv_ExifTranslateTags
				Try
					ifdTag = .Root.GetIFDByDef(RenraRia.Picture.IFDPos.MakerNotesIFD).Tag(CType(TiffTag, RenraRia.Picture.ExifTag))
				Catch ex As Exception
					Throw New ApplicationException("" & _Parent._Resources(10))
				End Try
			End With

			If (ifdTag Is Nothing) Then Throw New ApplicationException("" & _Parent._Resources(10))

			values = ifdTag.Value
			' The same tag value is also read as unsigned words, so that mask words are widened to
			' ULong without sign extension.
			words = ifdTag.Value

#End Region

#Region "Count of focus points"

			If ((values Is Nothing) OrElse (words Is Nothing) OrElse (values.Length < 8)) Then Throw New ApplicationException("" & _Parent._Resources(10))

			count = values(2)

			If (count < 0) Then Throw New ApplicationException("" & _Parent._Resources(10))

			' The layout is 8 header values, then count widths, heights, x and y positions, then
			' one 16-bit mask word per 16 points rounded up. Example: a count of 20 needs 8 + 80 +
			' 2 = 90 entries, with mask words at 88 and 89.
			Dim requiredLength As Integer = 8 + (count << 2) + ((count + 15) >> 4)

			If ((values.Length < requiredLength) OrElse (words.Length < requiredLength)) Then Throw New ApplicationException("" & _Parent._Resources(10))

			validCount = values(3)

#End Region

			scaleX = values(4) / values(6)
			scaleY = values(5) / values(7)
			widthOffset = 8
			heightOffset = 8 + count
			xOffset = 8 + (count << 1)
			yOffset = xOffset + count
			halfWidth = values(4) >> 1
			halfHeight = values(5) >> 1
			blockCount = (count + 15) >> 4

#Region "Getting bitmask focus points"

			maskIndex = 8 + (count << 2)
			focusMask = 0
			shift = 0

			For block As Integer = 1 To blockCount
				' Each mask word is shifted 16 bits further than the one before: word 88 supplies
				' bits 0–15 and word 89 bits 16–31, and bit i belongs to point i+1.
				focusMask = focusMask Or (CULng(words(maskIndex)) << shift)
				shift += 16
				maskIndex += 1
			Next block

#End Region

			' This index lands at 8 + 4 × count; the value stored there is taken as a 1-based
			' point number.
			selectedIndex = yOffset + count
			ReDim points(count - 1)

			For i As Integer = 0 To count - 1
				' Each area gives its scaled centre as GetAFPoints does, then _Resources(18)
				' followed by the width and height scaled by the same factors.
				points(i) = "(" & halfWidth + Math.Round(values(xOffset + i) * scaleX) & "" & halfHeight + Math.Round(values(yOffset + i) * scaleY) & ")*_" & _Parent._Resources(18) & "_(" & Math.Round(values(widthOffset + i) * scaleX) & "" & Math.Round(values(heightOffset + i) * scaleY) & ")"
			Next i

#Region "Parsing instruction"

			Select Case CStr(instruction).ToLower()
				Case ""
					Try
						' A stored value outside 1 to count makes the array index throw, and the
						' Catch answers _Resources(19) instead.
						selectedPoint = points(values(selectedIndex) - 1)
					Catch ex As Exception
						selectedPoint = _Parent._Resources(19)
					End Try

				Case ""
					For i As Integer = 0 To count - 1
						points(i) = _Parent._Resources(17) & "!" & (i + 1).ToString & "" & points(i)
					Next

					Return Join(points, "")
				Case ""
					If (count = 1) Then Return points(0)
					If (focusMask = 0) Then Return _Parent._Resources(16)
					' Unlike GetAFPoints, every point up to count is tested against the 64-bit
					' mask.
					Dim bit As ULong = 1, text As New System.Text.StringBuilder, last As Integer = count - 1

					For i As Integer = 0 To last
						If ((focusMask And bit) <> 0) Then text.Append("" & points(i))
						bit <<= 1
					Next i

					Return text.ToString(2, text.Length - 2)
				Case ""
					If (count = 1) Then Return "0"
					If (focusMask = 0) Then Return _Parent._Resources(16)
					Dim bit As ULong = 1, text As New System.Text.StringBuilder, last As Integer = count - 1

					For i As Integer = 0 To last
						If ((focusMask And bit) <> 0) Then text.Append("." & (i + 1).ToString)
						bit <<= 1
					Next i

					Return text.ToString(2, text.Length - 2)
				Case Else
					Return ""
			End Select

#End Region

			' Reached only from the branch that picks one point; every other branch returns inside
			' the Select.
			Return selectedPoint
		End Function

#Region "Face detection"

		Private Function GetFaceDataList() As String
			Dim faces As RenraRia.Picture.Tiff.AFData() = _Parent.mv_ExifTranslateTags.Root.GetFaceData()

			' An empty list from GetFaceData gives Nothing rather than empty text.
			If (faces.Length = 0) Then Return Nothing

			Dim text As New System.Text.StringBuilder

			For i As Integer = 0 To faces.GetUpperBound(0)
				text.AppendLine(String.Format("", faces(i).AFCenter.X, faces(i).AFCenter.Y, faces(i).AFSize.Width, faces(i).AFSize.Height, faces(i).PictureSize.Width, faces(i).PictureSize.Height))
			Next

			' Drops the last two characters, the line break that AppendLine wrote after the final
			' entry.
			Return text.ToString(0, text.Length - 2)
		End Function

		Private Function GetAFDataList() As String
			Dim areas As RenraRia.Picture.Tiff.AFData() = _Parent.mv_ExifTranslateTags.Root.GetAFData()

			' An empty list from GetAFData gives Nothing, and otherwise each area becomes one
			' line, with the final line break dropped as in GetFaceDataList.
			If (areas.Length = 0) Then Return Nothing

			Dim text As New System.Text.StringBuilder

			For i As Integer = 0 To areas.GetUpperBound(0)
				text.AppendLine(String.Format("", areas(i).AFCenter.X, areas(i).AFCenter.Y, areas(i).AFSize.Width, areas(i).AFSize.Height, areas(i).PictureSize.Width, areas(i).PictureSize.Height))
			Next

			Return text.ToString(0, text.Length - 2)
		End Function

#End Region

#Region "Others"

		''' <summary>
		''' Turns a four-byte or four-character version field into text of the form two digits, a
		''' dot and two digits. Input that is too short or of an unsupported type returns
		''' _Resources(20).
		''' </summary>
		Private Function FormatVersion(ByVal value As Object) As String
			Dim i As Integer, version As String = ""

			If (TypeOf value Is Byte()) Then
				Dim bytes As Byte() = value, byteCount As Integer = bytes.Length, minByteCount As Integer = 4

				If (byteCount < minByteCount) Then Return _Parent._Resources(20)

				' Byte input takes its first four bytes either as numbers below 10, concatenated
				' as digits, or as ASCII digit codes 48–57, turned into characters. Both bytes 0,
				' 2, 1, 0 and bytes 48, 50, 49, 48 give the string 0210.
				If ((CByte(bytes.GetValue(0)) > -1) And (CByte(bytes.GetValue(0)) < 10)) Then
					For i = 0 To 3
						version &= CByte(bytes.GetValue(i))
					Next i
				ElseIf ((CByte(bytes.GetValue(0)) > 47) And (CByte(bytes.GetValue(0)) < 58)) Then
					For i = 0 To 3
						version &= Chr(CByte(bytes.GetValue(i)))
					Next i
				Else
					Return _Parent._Resources(20)
				End If

				bytes = Nothing
			ElseIf (TypeOf value Is String) Then
				Dim text As String = value

				' Text input keeps only its first four characters.
				version = Left(text, 4)
			Else
				Return _Parent._Resources(20)
			End If

			Dim versionLength As Integer = version.Length, minVersionLength As Integer = 4

			If (versionLength < minVersionLength) Then Return _Parent._Resources(20)

#Region "1. Formatting version number"

			' Text whose first character has a code above 47 becomes two characters, a dot and two
			' more, so 0210 gives 02.10. Otherwise each of the four characters is replaced by its
			' character code.
			If (AscW(version) > 47) Then
				version = version.Substring(0, 2) & "." & version.Substring(2, 2)
			Else
				version = AscW(version.Substring(0, 1)) & AscW(version.Substring(1, 1)) & "." & AscW(version.Substring(2, 1)) & AscW(version.Substring(3, 1))
			End If

#End Region

#Region "2. trim 1st byte of some MakerNotes"

			' A leading 1 is removed after formatting: 12.34 becomes 2.34.
			If (version.Substring(0, 1) = "1") Then version = version.Substring(1)

#End Region

			Return Trim(ASCIIZ(version))
		End Function

#End Region

		''' <summary>
		''' Copies length elements from startIndex out of a Byte, String, UShort or UInteger array
		''' into a new array of the same type; any other value returns Nothing.
		''' </summary>
		Private Function CopySubArray(ByVal value As Object, ByVal startIndex As Integer, ByVal length As Integer) As Object
			If ((IsArray(value) = False) OrElse (IsNumeric(startIndex) = False) Or (IsNumeric(length) = False)) Then Return Nothing

			If (TypeOf value Is Byte()) Then
				Dim source As Byte() = value

				' Copies only when the source is non-empty, startIndex is not negative and
				' startIndex + length stays strictly below the source length. From ten bytes,
				' start 2 with length 5 gives elements 2 to 6, while start 5 with length 5 returns
				' Nothing.
				If (((source.Length > 0) AndAlso (startIndex > -1)) And (startIndex + length < source.Length)) Then
					Dim copy(length - 1) As Byte
					System.Array.Copy(CType(value, Byte()), startIndex, copy, 0, length)
					Return copy
				Else
					Return Nothing
				End If

			ElseIf (TypeOf value Is String()) Then
				Dim source As String() = value, copy() As String

				If (((source.Length > 0) AndAlso (startIndex > -1)) And (startIndex + length < source.Length)) Then
					ReDim copy(length - 1)
					System.Array.Copy(CType(value, String()), startIndex, copy, 0, length)
					Return copy
				Else
					Return Nothing
				End If

			ElseIf (TypeOf value Is UShort()) Then
				Dim source As UShort() = value, copy() As UShort

				If (((source.Length > 0) AndAlso (startIndex > -1)) And (startIndex + length < source.Length)) Then
					ReDim copy(length - 1)
					System.Array.Copy(CType(value, UShort()), startIndex, copy, 0, length)
					Return copy
				Else
					Return Nothing
				End If

			ElseIf (TypeOf value Is UInteger()) Then
				Dim source As UInteger() = value, copy As UInteger()

				If (((source.Length > 0) AndAlso (startIndex > -1)) And (startIndex + length < source.Length)) Then
					ReDim copy(length - 1)
					System.Array.Copy(CType(value, UInteger()), startIndex, copy, 0, length)
					Return copy
				Else
					Return Nothing
				End If

			Else
				Return Nothing
			End If
		End Function

#End Region

	End Class

#End Region

End Class
