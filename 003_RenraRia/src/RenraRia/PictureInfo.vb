' Fills data grids from an INI section and builds display strings that describe the current
' picture. CreateGrid reads the numbered ItemN keys of a Section and builds head rows and value
' rows through CreateRowHead and CreateRowValue. It then hands the finished list to SetMeta on the
' UI thread, which replaces the grid's rows. The JPEG getters read the shared _Picture field and
' return an empty string when it is Nothing or its source is not a JPEG. FormatBytes and Flash are
' shared helpers that use no instance state.
Imports INI
Imports RenraRia.Picture

Namespace Global
    Partial Public Class PictureInfo
        Inherits UserControl
#If False Then ' repeat: declared in another file of this class
		Implements Initialization.Initable
		Implements Localization.ILocalizationResource
#End If

#If False Then ' repeat: declared in another file of this class
        ''' <summary>
        ''' Picture the JPEG getters describe; while it is Nothing each of them returns an empty
        ''' string.
        ''' </summary>
        Private _Picture As RenraRia.Picture.Picture
#End If

#If False Then ' repeat: declared in another file of this class
		''' <summary>
		''' Localized texts; entry 0 is the message CreateGrid shows when no route could put the
		''' rows into the grid.
		''' </summary>
		Private Shared _Resources() As String
#End If

#Region "Methods"
        ''' <summary>The key of the section under that name (the first where the section keeps it more than once), Nothing where it is missing.</summary>
        Private Shared Function ItemKey(ByVal Items As Section, ByVal Name As String) As Key
            ' The section hands back either a single Key or an array of Keys, so the result is
            ' checked before the cast.
            Dim Found As Object = Items.Key(Name)
            If TypeOf Found Is Key() Then Return DirectCast(Found, Key())(0)
            Return DirectCast(Found, Key)
        End Function

        Private Sub CreateGrid(ByVal Grid As DataGridView, ByVal Items As Section)
            ' the view file's section is missing where its name (hidden in the code) could not be given
            If Items Is Nothing Then Return
            Dim Rows As New List(Of DataGridViewRow)
            Dim Idx As Integer
            ' Items are read as Item0, Item1 and so on, and the loop stops at the first index
            ' without a .Value key. A gap in the numbering therefore hides every item after it.
            While Items.KeyExists("Item" & Idx.ToString & ".Value")
                ' A type other than "head" or "value", or a missing type, adds no row, but the
                ' index still advances.
                Select Case Items.KeyExt("Item" & Idx.ToString & ".Type", "")
                    Case "head"
                        Dim OpenKey As Key = ItemKey(Items, "Item" & Idx.ToString & ".Open")
                        If OpenKey Is Nothing Then
                            ' A missing Open key is written into the section as "0" and read back.
                            ' The row then holds a real Key object instead of Nothing, so the
                            ' header starts closed.
                            Items.Key("Item" & Idx.ToString & ".Open") = "0"
                            OpenKey = ItemKey(Items, "Item" & Idx.ToString & ".Open")
                        End If
                        CreateRowHead(Rows, ItemKey(Items, "Item" & Idx.ToString & ".Value"), ItemKey(Items, "Item" & Idx.ToString & ".ForeColor"), _
                                      ItemKey(Items, "Item" & Idx.ToString & ".BackColor"), OpenKey)
                    Case "value"
                        CreateRowValue(Rows, ItemKey(Items, "Item" & Idx.ToString & ".Value"), ItemKey(Items, "Item" & Idx.ToString & ".Variable"))
                End Select
                Idx += 1
            End While
            ' The rows are built off the grid. Only the final swap is marshalled through Invoke on
            ' the first of the control, its form or its parent that already has a window handle.
            If Me.IsHandleCreated Then
                Me.Invoke(New SetMetaCallback(AddressOf SetMeta), Grid, Rows)
            ElseIf Me.FindForm IsNot Nothing AndAlso Me.FindForm.IsHandleCreated Then
                Me.FindForm.Invoke(New SetMetaCallback(AddressOf SetMeta), Grid, Rows)
            ElseIf Me.Parent IsNot Nothing AndAlso Me.Parent.IsHandleCreated Then
                Me.Parent.Invoke(New SetMetaCallback(AddressOf SetMeta), Grid, Rows)
            Else
                Try
                    ' With no handle anywhere, a direct call is tried first; if it throws, Invoke
                    ' is tried, and if that also fails a warning naming the grid is shown.
                    SetMeta(Grid, Rows)
                Catch ex As Exception
                    Try
                        Me.Invoke(New SetMetaCallback(AddressOf SetMeta), Grid, Rows)
                    Catch ex2 As Exception
                        RenraRia.MessageBox.Message.Show(_Resources(0), Grid.Name, RenraRia.MessageBox.eIcon.Exclamation, RenraRia.MessageBox.eButton.Ok, RenraRia.MessageBox.eButton.None)
                    End Try
                End Try
            End If
        End Sub

		Private Sub SetMeta(ByVal Grid As DataGridView, ByVal Rows As List(Of DataGridViewRow))
			Try
				' Layout is suspended for the swap and resumed in Finally, so a failure while
				' adding rows does not leave the grid suspended.
				Grid.SuspendLayout()
				Grid.Rows.Clear()
				Grid.Rows.AddRange(Rows.ToArray)
				For x As Integer = 0 To Grid.RowCount - 1
					' Every row added here starts hidden.
					Grid.Rows(x).Visible = False
				Next
			Finally
				Grid.ResumeLayout()
			End Try
		End Sub

		Private Sub CreateRowHead(ByVal Rows As List(Of DataGridViewRow), ByVal Name As Key, ByVal ForeColor As Key, _
									   ByVal BackColor As Key, ByVal Open As Key)
			Dim Row As New DataGridViewRow
			Dim NameCell As New DataGridViewTextBoxCell
			' The Name, ForeColor, BackColor and Open keys must all be present. Open goes through
			' CInt and then CBool, so "0" gives False, any other integer gives True, and
			' non-numeric text throws.
			Dim Info As New HeaderItems With {.Name = Name.Value,
											  .ForeColor = Color.FromName(ForeColor.Value),
											  .BackColor = Color.FromName(BackColor.Value),
											  .Open = CBool(CInt(Open.Value))}
			NameCell.Value = Info.Name
			' The header data rides on the cell's Tag, so it can be read back from the grid later.
			NameCell.Tag = Info
			Row.Cells.Add(NameCell)
			Rows.Add(Row)
		End Sub

		Private Sub CreateRowValue(ByVal Rows As List(Of DataGridViewRow), ByVal Name As Key, ByVal Variable As Key)
			Dim Row As New DataGridViewRow(), VarCell As New DataGridViewTextBoxCell, nameCell As New DataGridViewTextBoxCell

			Dim Info As New ValueItems With {.Name = Name.Value,
											 .Variable = Variable.Value}
			nameCell.Value = Info.Name
			nameCell.Tag = Info
			Row.Cells.Add(nameCell)
			' Value rows have two cells; the second is added empty here.
			Row.Cells.Add(VarCell)
			Rows.Add(Row)
		End Sub

		Public Shared Function FormatBytes(ByRef Size As Long) As String
			' The size is divided by 1024 at most three times, so GB is the largest unit. For
			' example, 1536 becomes 1.5 and is formatted "1.50KB", while 500 stays "500B" with no
			' decimals.
			Dim Ext As String = "", fSize As Double = Size
			Ext = "B"
			If fSize >= 1024 Then
				fSize /= 1024
				Ext = "KB"
			End If
			If fSize >= 1024 Then
				fSize /= 1024
				Ext = "MB"
			End If
			If fSize >= 1024 Then
				fSize /= 1024
				Ext = "GB"
			End If
			If Ext = "B" Then
				Return FormatNumber(fSize, 0, TriState.True, TriState.False) & Ext
			End If
			Return FormatNumber(fSize, 2, TriState.True, TriState.False) & Ext
		End Function

		Public Shared Function Flash(ByVal Value As Integer) As String
			Return RenraRia.Picture.Picture.ConvertFlashToString(Value)
		End Function

		Public Function JPEGComment() As String
			If _Picture IsNot Nothing Then
				Dim JPEG As JPEG
				If TypeOf _Picture.SourceClass Is JPEG Then
					JPEG = _Picture.SourceClass
					If JPEG.MarkerExists(JPEG_Marker.COM) Then
						Dim Markers() As RenraRia.Picture.JPEGMarker = JPEG.Markers(JPEG_Marker.COM)
						Dim Buffer As String = ""
						Dim i As Integer
						For i = 0 To Markers.GetUpperBound(0)
							' Each comment marker adds ", " and then its text. For markers "a" and
							' "b" the buffer is ", a, b", and Mid from position 3 returns "a, b".
							Buffer &= ", " & Markers(i).Data.getASCIIZ(0, 0)
						Next
						Return Mid(Buffer, 3)
					Else
						Return ""
					End If
				End If
			End If
			Return ""
		End Function

		Public Function JFIFVersion() As String
			If _Picture IsNot Nothing Then
				Dim JPEG As JPEG
				If TypeOf _Picture.SourceClass Is JPEG Then
					JPEG = _Picture.SourceClass
					Dim App0 As RenraRia.Picture.App0
					App0 = JPEG.App0Read
					If App0 IsNot Nothing Then
						' The parts are joined without padding; major 1 and minor 2 give "1/2".
						Return App0.VersionMajor & "/" & App0.VersionMinor
					End If
				End If
			End If
			Return ""
		End Function

		Public Function JPEGCoding() As String
			If _Picture IsNot Nothing Then
				Dim JPEG As JPEG
				If TypeOf _Picture.SourceClass Is JPEG Then
					JPEG = _Picture.SourceClass
					Return JPEG.CodeType.ToString.Replace("^", "!")
				End If
			End If
			Return ""
		End Function

		Public Function JPEGSubSampling() As String
			If _Picture IsNot Nothing Then
				Dim JPEG As JPEG
				If TypeOf _Picture.SourceClass Is JPEG Then
					JPEG = _Picture.SourceClass
					' Takes the five characters from index 9 of the subsampling enum's name and
					' turns "^" into "/". The name must be at least 14 characters long.
					Return JPEG.SubSampling.ToString.Substring(9, 5).Replace("^", "/")
				End If
			End If
			Return ""
		End Function

		Public Function JPEGThumbSubSampling() As String
			If _Picture IsNot Nothing Then
				If TypeOf _Picture.SourceClass Is JPEG Then
					Dim JPEG As JPEG = _Picture.SourceClass
					If JPEG.ThumbnailExists() = ThumbType.NoThumb Then
						Return ""
					End If
					Try
						Dim Thumb As ThumbType = JPEG.ThumbnailExists
						' Auto is resolved to the Exif thumbnail when the file has Exif data,
						' otherwise to the JFIF thumbnail.
						If Thumb = ThumbType.Auto Then
							If JPEG.HasExif Then
								Thumb = ThumbType.Exif
							Else
								Thumb = ThumbType.JPEG
							End If
						End If
						Select Case Thumb
							Case ThumbType.NoThumb
								Return ""
							Case ThumbType.Exif
								' The Exif thumbnail is taken from page 1 of the Exif object and
								' decoded as its own JPEG to read its subsampling.
								Dim JPGThumb As RenraRia.Picture.JPEG, IFD As RenraRia.Picture.IFD = JPEG.ExifObject.Page(1)
								If IFD.ThumbNailExists Then
									Try
										JPGThumb = New RenraRia.Picture.JPEG(IFD.ThumbNail)
										Return "Exif: (" & JPGThumb.SubSampling.ToString.Substring(9, 5).Replace("^", "/")
									Finally
										JPGThumb = Nothing
									End Try
								Else
									Return ""
								End If
							Case ThumbType.JPEG
								Dim Markers() As RenraRia.Picture.JPEGMarker = JPEG.Markers(JPEG_Marker.APP0), App0 As RenraRia.Picture.App0, JPEGThumb As RenraRia.Picture.JPEG
								For Idx As Integer = 0 To Markers.GetUpperBound(0)
									' Only APP0 markers whose text is "JFIF" are parsed. The first
									' one found decides the result, and if none is found the
									' result is empty.
									If Markers(Idx).Data.getASCIIZ(0, 0) = "JFIF" Then
										App0 = New RenraRia.Picture.App0(Markers(Idx).Data)
										Try
											JPEGThumb = New RenraRia.Picture.JPEG(App0.ThumbData)
											Return "JFIF: (" & JPEGThumb.SubSampling.ToString.Substring(9, 5).Replace("^", "/")
										Finally
											App0 = Nothing
											JPEGThumb = Nothing
										End Try
									End If
								Next
								Return ""
							Case ThumbType.MPO
								' Any kind of MPO thumbnail is accepted for the subsampling text.
								Return "MPO (" & JPEG.GetMPOThumbnail(RenraRia.Picture.JPEG.MPOThumbnailType.Any).SubSampling.ToString.Substring(9, 5).Replace("^", "/")
#If False Then ' ThumbType kennt die Vorschauarten EXV und EMB nicht (beide gaben nur einen leeren Text)
							Case ThumbType.EXV
								Return ""
							Case ThumbType.EMB
								Return ""
#End If
						End Select
					Catch ex As Exception
						' When reading a thumbnail throws, the thumbnail kind's enum name is
						' returned instead.
						Return "" & JPEG.ThumbnailExists.ToString
					End Try
					JPEG = Nothing
				End If
			End If
			Return ""
		End Function
#End Region

    End Class

End Namespace
