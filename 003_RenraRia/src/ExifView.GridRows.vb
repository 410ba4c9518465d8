Imports RenraRia.Picture

Partial Public Class ExifView
Implements RenraRia.Localization.ILocalizationResource

	''' <summary>
	''' Builds a two-cell row of caption and five-star rating cell and adds it to the section. Any
	''' exception is swallowed, so the method then returns Nothing and the section gets no row.
	''' </summary>
	Private Function CreateRatingRow(section As RenraRia.Dialog.Routinen.Controls.Grid.Section, caption As String, ratingTag As IFDTag, percentTag As IFDTag, directory As IFD) As DataGridViewRow
		Try
			Dim cell As DataGridViewCell
			Dim row As New DataGridViewRow()

			cell = New DataGridViewTextBoxCell()
			cell.Value = caption & qi.gdo(";")

			'Style für Rating-Zeile
			Dim col As Color
			With cell.Style
				' The caption turns green when at least one of the two rating tags exists and red
				' when both are missing. Unlike the other row builders, this colouring applies in
				' view mode too.
				If percentTag IsNot Nothing OrElse ratingTag IsNot Nothing Then
					col = Color.Green
				Else
					col = Color.Red
				End If

				.ForeColor = col
				.SelectionBackColor = col
				.SelectionForeColor = Color.White
			End With

			row.Cells.Add(cell)

			' The cell is built with five stars. CInt on the value later relies on the Integer
			' ValueType set below.
			cell = New RenraRia.Grid.RatingCell(5, False, Color.Gold)
			With cell.Style
				.ForeColor = Color.DarkGoldenrod
			End With
			cell.ValueType = GetType(Integer)
			'Cell-Value setzen
			#Region "Cell-Value setzen"
			' An explicit Rating tag wins over RatingPercent. The percentage is only consulted
			' when Rating is absent.
			If ratingTag IsNot Nothing Then
				cell.Value = CInt(ratingTag.Value)
			ElseIf percentTag IsNot Nothing Then
				Dim Value As Integer = CInt(percentTag.Value)
				' Maps a percentage to stars in bands of about 25. For example, 50 falls in 38 To
				' 62 and gives 3, and 90 gives 5. Select Case takes the first matching case, so 87
				' matches 63 To 87 and gives 4. Negative values and values above 100 give 0.
				Select Case Value
					Case 0
						cell.Value = 0
					Case 1 To 12
						cell.Value = 1
					Case 13 To 37
						cell.Value = 2
					Case 38 To 62
						cell.Value = 3
					Case 63 To 87
						cell.Value = 4
					Case 87 To 100
						cell.Value = 5
					Case Else
						cell.Value = 0
				End Select
			Else
				cell.Value = 0
			End If
			#End Region

			' `col` was set in the caption block above, so both cells share the same selection
			' colour.
			cell.Style.SelectionBackColor = col

			' The order is fixed: index 0 wraps Rating and index 1 wraps RatingPercent.
			' MainGrid_CellValueChanged writes the star count through index 0 and a derived
			' percentage through index 1. Either tag may be Nothing here.
			Dim infos = New List(Of IFDTreeNodeEXIF) From {
				New IFDTreeNodeEXIF(ratingTag, directory, ExifTag.Rating, IFDTreeNodeEXIF.UserCommentType.Unknown, 0),
				New IFDTreeNodeEXIF(percentTag, directory, ExifTag.RatingPercent, IFDTreeNodeEXIF.UserCommentType.Unknown, 0)
			}
			cell.Tag = infos.ToArray
			row.Cells.Add(cell)

			' The row is added before ReadOnly is set. The caption stays read-only, and the rating
			' cell can be edited only while mv_Edit is set.
			section.Rows.Add(row)
			With row
				.Cells(0).ReadOnly = True
				If mv_Edit Then
					.Cells(1).ReadOnly = False
				Else
					.Cells(1).ReadOnly = True
				End If
			End With
			Return row
		Catch ex As Exception
		End Try
		' Reached only when an exception skipped the Return above.
		Return Nothing
	End Function

	''' <summary>
	''' Adds a caption plus text row bound to one EXIF tag. In view mode a missing tag produces no
	''' row. In edit mode it produces a red row, so the value can be entered, and a present tag
	''' produces a green row. commentType and index are forwarded unchanged to the IFDTreeNodeEXIF
	''' node. Exceptions are swallowed.
	''' </summary>
	Private Sub AddTextRow(section As RenraRia.Dialog.Routinen.Controls.Grid.Section, caption As String, ifdTag As IFDTag, directory As IFD, Tag As ExifTag, bigText As Boolean, Optional commentType As IFDTreeNodeEXIF.UserCommentType = IFDTreeNodeEXIF.UserCommentType.Unknown, Optional index As Integer = 0)
		Try
			Dim row As New DataGridViewRow()

			Dim cell As New DataGridViewTextBoxCell
			cell.Value = caption & qi.gdo(";")
			row.Cells.Add(cell)

			Dim col As Color
			If mv_Edit Then
				If ifdTag IsNot Nothing Then
					col = Color.Green
				Else
					col = Color.Red
				End If
			ElseIf ifdTag Is Nothing Then
				' The row and caption cell were already created, so they are disposed before
				' leaving without a row.
				row.Dispose()
				cell.Dispose()
				Return
			End If

			' In view mode `col` keeps its default Color.Empty, so the caption uses the grid's
			' normal colour.
			cell.Style.ForeColor = col

			' The `cell` variable is reused for the value cell. The caption cell is already held
			' by the row.
			cell = New RenraRia.Grid.Ableitungen.DataGridView_BigTextBoxCell(bigText)
			' The node stored in Tag is what MainGrid_CellValueChanged later writes the edited
			' text back through.
			Dim info As New IFDTreeNodeEXIF(ifdTag, directory, Tag, commentType, index)
			cell.Tag = info
			cell.Value = info.ReadInfo

			row.Cells.Add(cell)


			' Selection colours are only overridden while editing, so the red or green marking
			' stays visible on the selected row.
			If mv_Edit Then
				For c As Integer = 0 To row.Cells.Count - 1
					With row.Cells(c).Style
						.SelectionBackColor = col
						.SelectionForeColor = Color.White
					End With
				Next
			End If

			section.Rows.Add(row)

			With row
				.Resizable = DataGridViewTriState.True

				.Cells(0).ReadOnly = True
				If mv_Edit Then
					.Cells(1).ReadOnly = False
				Else
					.Cells(1).ReadOnly = True
				End If
			End With
		Catch ex As Exception
		End Try
	End Sub

	''' <summary>
	''' Adds a row whose value cell uses an input mask chosen by gpsType. maxValue picks the wider
	''' mask when the degrees need three digits: 180 takes the first form, while 90 takes the
	''' shorter one. maxValue is also kept in GPSInfo for range checks during editing.
	''' </summary>
	Private Sub AddGpsMaskedRow(section As RenraRia.Dialog.Routinen.Controls.Grid.Section, caption As String, refTag As IFDTag, valueTag As IFDTag, directory As IFD, refTagId As GPSTag, valueTagId As GPSTag, gpsType As GPSInfo.GPSType, maxValue As Integer)
		Try
			Dim missing As Boolean = False

			'Prüfen ob Value vorhanden ist
			If valueTag Is Nothing Then
				missing = True
			End If

			' Only the value tag decides whether the row is skipped in view mode; the reference
			' tag is not checked.
			If mv_Edit = False AndAlso missing = True Then Return

			Dim row As New DataGridViewRow()

			Dim cell As New DataGridViewTextBoxCell()
			cell.Value = caption & qi.gdo(";")
			row.Cells.Add(cell)


			Dim col As Color
			If mv_Edit Then
				If missing Then
					col = Color.Red
				Else
					col = Color.Green
				End If
			End If

			cell.Style.ForeColor = col

			Select Case gpsType
				Case GPSInfo.GPSType.Direction
					cell = New RenraRia.Grid.Ableitungen.DataGridView_MaskedTextBoxCell(qi.gdo("000Ǜ±000!00,00#"))
				Case GPSInfo.GPSType.Height
					cell = New RenraRia.Grid.Ableitungen.DataGridView_MaskedTextBoxCell(qi.gdo("000000.000"))
				Case GPSInfo.GPSType.Position
					If maxValue > 99 Then
						cell = New RenraRia.Grid.Ableitungen.DataGridView_MaskedTextBoxCell(qi.gdo("000Ǜ±000!00,00#"))
					Else
						cell = New RenraRia.Grid.Ableitungen.DataGridView_MaskedTextBoxCell(qi.gdo("00!00,00#"))
					End If
			End Select

			' GPSInfo carries both tags and their IDs, so one cell edit can write the reference
			' and the value together.
			Dim info As New GPSInfo(refTag, valueTag, directory, refTagId, valueTagId, gpsType, maxValue)

			cell.Tag = info
			' ReadInfo yields the string form that the masked cell displays.
			cell.Value = info.ReadInfo()

			row.Cells.Add(cell)


			If mv_Edit Then
				For c As Integer = 0 To row.Cells.Count - 1
					With row.Cells(c).Style
						.SelectionBackColor = col
						.SelectionForeColor = Color.White
					End With
				Next
			End If


			section.Rows.Add(row)

			With row
				.Resizable = DataGridViewTriState.True

				.Cells(0).ReadOnly = True
				If mv_Edit Then
					.Cells(1).ReadOnly = False
				Else
					.Cells(1).ReadOnly = True
				End If
			End With
		Catch ex As Exception
		End Try
	End Sub

	''' <summary>
	''' Adds a latitude or longitude row using a GeoFieldCell with the German view format instead of
	''' a masked string. The value is read with ReadInfoX, and edits come back through the
	''' GeoCoordinate branch of MainGrid_CellValueChanged into WriteInfoX. maxValue is passed as 0
	''' because these cells skip the string range checks.
	''' </summary>
	Private Sub AddGpsCoordinateRow(section As RenraRia.Dialog.Routinen.Controls.Grid.Section, caption As String, refTag As IFDTag, valueTag As IFDTag, directory As IFD, refTagId As GPSTag, valueTagId As GPSTag, gpsType As GPSInfo.GPSType)
		Try
			Dim missing As Boolean = False

			'Prüfen ob Value vorhanden ist
			If valueTag Is Nothing Then
				missing = True
			End If

			If mv_Edit = False AndAlso missing = True Then Return

			Dim row As New DataGridViewRow()

			Dim cell As New DataGridViewTextBoxCell With {
				.Value = caption & qi.gdo(";")
			}
			row.Cells.Add(cell)


			Dim col As Color
			If mv_Edit Then
				If missing Then
					col = Color.Red
				Else
					col = Color.Green
				End If
			End If

			cell.Style.ForeColor = col

			Select Case gpsType
				Case GPSInfo.GPSType.Longitude
					cell = New RenraRia.Grid.GeoFieldCell(RenraRia.Types.GeoCoordinate.ViewFormat.German, New RenraRia.Types.Longitude)
				Case GPSInfo.GPSType.Latitude
					cell = New RenraRia.Grid.GeoFieldCell(RenraRia.Types.GeoCoordinate.ViewFormat.German, New RenraRia.Types.Latitude)
			End Select

			Dim info As New GPSInfo(refTag, valueTag, directory, refTagId, valueTagId, gpsType, 0)

			cell.Tag = info
			cell.Value = info.ReadInfoX()

			row.Cells.Add(cell)


			If mv_Edit Then
				For c As Integer = 0 To row.Cells.Count - 1
					With row.Cells(c).Style
						.SelectionBackColor = col
						.SelectionForeColor = Color.White
					End With
				Next
			End If


			section.Rows.Add(row)

			With row
				.Resizable = DataGridViewTriState.True

				.Cells(0).ReadOnly = True
				If mv_Edit Then
					.Cells(1).ReadOnly = False
				Else
					.Cells(1).ReadOnly = True
				End If
			End With
		Catch ex As Exception
		End Try
	End Sub

	''' <summary>
	''' Writes an edited value back to the tag objects stored in the cell's Tag and marks the view
	''' dirty. Header events (index -1) are ignored. RatingCell is tested first because its Tag is
	''' also an IFDTreeNodeEXIF array; without that order, the generic array branch would write the
	''' star count into both tags.
	''' </summary>
	Private Sub MainGrid_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles mv_MainGrid.CellValueChanged
		If e.RowIndex <> -1 Then
			If e.ColumnIndex <> -1 Then
				Dim Grid As DataGridView = CType(sender, DataGridView)
				Dim Cell As DataGridViewCell = Grid.Rows(e.RowIndex).Cells(e.ColumnIndex)

				With Cell
					If TypeOf Cell Is RenraRia.Grid.RatingCell Then
						Dim hiarray As IFDTreeNodeEXIF() = CType(.Tag, IFDTreeNodeEXIF())
						hiarray(0).WriteInfo(CStr(.Value))

						'Anpassung Rating => RatingPercent
						Select Case CInt(.Value)
							Case 0
								hiarray(1).WriteInfo(qi.gdo("1"))
							Case 1
								hiarray(1).WriteInfo(qi.gdo("0"))
							Case 2
								hiarray(1).WriteInfo(qi.gdo("0Ĵ"))
							Case 3
								hiarray(1).WriteInfo(qi.gdo("7ı"))
							Case 4
								hiarray(1).WriteInfo(qi.gdo("5Ĵ"))
							Case 5
								hiarray(1).WriteInfo(qi.gdo(";ĸ"))
						End Select

						Dirty = True
					ElseIf TypeOf Cell.Tag Is IFDTreeNodeEXIF Then
						Dim tag As IFDTreeNodeEXIF = CType(Cell.Tag, IFDTreeNodeEXIF)
						tag.WriteInfo(CType(.Value, String))
						Dirty = True
					ElseIf TypeOf Cell.Tag Is IFDTreeNodeEXIF() Then
						Dim tags As IFDTreeNodeEXIF() = CType(Cell.Tag, IFDTreeNodeEXIF())
						For Each tag As IFDTreeNodeEXIF In tags
							tag.WriteInfo(CType(.Value, String))
						Next
						Dirty = True
					ElseIf TypeOf Cell.Tag Is GPSInfo Then
						Dim tag As GPSInfo = CType(Cell.Tag, GPSInfo)

						If Cell.ValueType.Equals(GetType(String)) = True Then
							Dim str As String = CType(.Value, String)
							If str.Length = 0 Then Exit Sub
							Dim refstring As String = qi.gdo("")

							Select Case tag.Type
								Case GPSInfo.GPSType.Position
									Select Case tag.RefTag
										Case GPSTag.LatitudeRef
											' The first character of the entered text selects the
											' reference value. Any other character falls back to
											' the default for that axis.
											Select Case Left(str, 1)
												Case qi.gdo("R")
													refstring = qi.gdo("R")
												Case Else
													refstring = qi.gdo("O")
											End Select
										Case GPSTag.LongitudeRef
											Select Case Left(str, 1)
												Case qi.gdo("V")
													refstring = qi.gdo("V")
												Case Else
													refstring = qi.gdo("N")
											End Select
									End Select

									' Drops the two leading characters (reference and separator),
									' then splits the rest into degrees, minutes and seconds.
									' ReDim Preserve forces exactly three parts.
									str = Mid(str, 3)
									str = Replace(Replace(str, qi.gdo("&"), qi.gdo("±")), qi.gdo("#"), qi.gdo(""))

									Dim tmparray = Split(str, qi.gdo("±"))
									If tmparray.Length <> 3 Then
										ReDim Preserve tmparray(2)
									End If

									Dim errorcounter As Integer = 0

									' Blank or placeholder parts are replaced and counted. Numeric
									' parts are normalised through CDbl after removing mask
									' characters.
									For c As Integer = 0 To tmparray.GetUpperBound(0)
										tmparray(c) = tmparray(c).Trim
										If tmparray(c).Length = 0 OrElse tmparray(c) = qi.gdo("-") Then
											tmparray(c) = qi.gdo("1")
											errorcounter += 1
										Else
											tmparray(c) = CDbl(tmparray(c).Replace(qi.gdo("!"), qi.gdo(""))).ToString
										End If
									Next

									' When all three parts were blank, the cell is cleared instead
									' of reformatted.
									If errorcounter = 3 Then
										.Value = qi.gdo("")
									Else
										' Range rules: degrees at most tag.MaxValue, minutes at
										' most 59, and seconds below 60. With MaxValue 90, an
										' input of 91 degrees shows resource 93 and returns
										' without writing. A conversion failure shows resource 96.
										Try
											If CInt(tmparray(0)) > tag.MaxValue Then
												.ErrorText = String.Format(_Resources(93), tag.MaxValue)
												Return
											ElseIf CInt(tmparray(1)) > 59 Then
												.ErrorText = _Resources(94)
												Return
											ElseIf CDbl(tmparray(2)) >= 60 Then
												.ErrorText = _Resources(95)
												Return
											End If
										Catch ex As Exception
											.ErrorText = _Resources(96)
											Return
										End Try

										' Clears any error text left by an earlier invalid entry.
										.ErrorText = qi.gdo("")

										' Pads the seconds so their integer part is two characters
										' wide. For example, 5.5 truncates to 5, which has one
										' digit, so one space is prepended.
										Dim col As Integer = Math.Truncate(CDbl(tmparray(2)))
										Dim SecondString As String = Space(2 - col.ToString.Length) & tmparray(2)


										' Degrees are right-aligned to the digit count of
										' MaxValue, so 7 with MaxValue 180 becomes two spaces then
										' 7. Minutes are right-aligned to width 2.
										str = refstring & qi.gdo("!") & Right(Space(tag.MaxValue.ToString.Length) & tmparray(0), tag.MaxValue.ToString.Length) & qi.gdo("²ġ") & Right(Space(2) & tmparray(1), 2) & qi.gdo("%ġ") & SecondString & qi.gdo("#")
										.Value = str
									End If

								' Height: the last two characters are removed along with mask
								' characters, and the integer part is padded to five characters
								' before a suffix is appended.
								Case GPSInfo.GPSType.Height
									If str.Length > 1 Then
										str = Left(str, str.Length - 2).Replace(qi.gdo("!"), qi.gdo(""))
									End If

									If str = qi.gdo("-") OrElse str = qi.gdo("/") Then
										.Value = qi.gdo("")
									Else
										If str.Length > 0 Then
											Dim ival As Integer = Math.Truncate(CDbl(str))
											str = Space(5 - ival.ToString.Length) & CDbl(str).ToString & qi.gdo("""Ŭ")
										Else
											str = qi.gdo("")
										End If
										.Value = str
									End If
								' Direction: the first two characters hold the reference, with a
								' default when blank. The last character is removed, and the
								' integer part is padded to three characters.
								Case GPSInfo.GPSType.Direction
									Dim sLeft As String = Left(str, 2).Trim
									If sLeft.Length = 0 Then sLeft = qi.gdo("L")
									str = Mid(str, 3)
									If str.Length > 1 Then
										str = Left(str, str.Length - 1).Replace(qi.gdo("!"), qi.gdo(""))
									End If

									If str = qi.gdo("-") OrElse str = qi.gdo("/") Then
										.Value = qi.gdo("")
									Else
										If str.Length > 0 Then
											Dim ival As Integer = Math.Truncate(CDbl(str))
											str = Space(3 - ival.ToString.Length) & CDbl(str).ToString & qi.gdo("±")
										Else
											str = qi.gdo("")
										End If

										If str.Length > 0 Then
											.Value = sLeft & qi.gdo("!") & str
										Else
											.Value = qi.gdo("")
										End If
									End If
							End Select

							' OR keeps an existing True. When both operands are False, the setter
							' still runs with False, which raises ClearDirty and closes an open
							' tag editor.
							Dirty = Dirty Or tag.WriteInfo(CType(.Value, String))
						ElseIf Cell.ValueType.Equals(GetType(RenraRia.Types.GeoCoordinate)) = True Then
							Dirty = Dirty Or tag.WriteInfoX(CType(.Value, RenraRia.Types.GeoCoordinate))
						End If
					End If
				End With
			End If
		End If
	End Sub

	''' <summary>
	''' Enter jumps to the value column of the current row and starts editing without selecting all
	''' text. Suppressing the key stops the grid's default move to the next row.
	''' </summary>
	Private Sub MainGrid_KeyDown(sender As Object, e As KeyEventArgs)
		Dim Grid As DataGridView = CType(sender, DataGridView)
		Dim key As Keys = e.KeyData
		Select Case key
			Case Keys.Enter
				Grid.CurrentCell = Grid.Rows(Grid.CurrentCellAddress.Y).Cells(1)
				Grid.BeginEdit(False)
				e.Handled = True
				e.SuppressKeyPress = True
		End Select
	End Sub

End Class
