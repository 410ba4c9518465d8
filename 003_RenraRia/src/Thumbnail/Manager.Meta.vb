Imports RenraRia.Picture

Namespace Thumbnail
Partial Public Class Manager

	''' <summary>
	''' Liest Maße und Exif-Aufnahmedaten der Datei in die Bildinformation (für die Sortierung und die
	''' Spalten der Detailansicht); die Miniatur bleibt, wie sie ist.
	''' </summary>
	Private Sub FillMetaData(ByVal Info As PictureInfo)
		' Fills a picture's cached thumbnail record with its pixel size and a few Exif values, and
		' leaves the stored miniature as it is. FillMetaData opens the file only after
		' Picture.TestFileType accepts it. It reads Make, Model and Artist from the first IFD, and
		' date taken, exposure, aperture, focal length and ISO from the Exif IFD. All three Shared
		' helpers go through TagFirst, which reduces a multi-valued tag to its first element;
		' TagText and TagRational then convert that value.
		If Info Is Nothing OrElse Info.FileInfo Is Nothing Then Exit Sub
		Try
			If Not RenraRia.Picture.Picture.TestFileType(Info.FileInfo.FullName) Then Exit Sub
			Using pic As New RenraRia.Picture.Picture(Info.FileInfo.FullName, True, False)
				With Info.DBThumb
					.Width = pic.Width
					.Height = pic.Height
					' The product is taken as Long so a large image cannot overflow Integer. For
					' example, 6000 × 4000 gives 24,000,000, and a negative product becomes 0.
					.PixelCount = CUInt(Math.Max(0L, CLng(pic.Width) * pic.Height))
					' A file without Exif leaves here with width, height and pixel count already
					' written; Using still disposes the picture.
					If Not pic.HasExif() Then Exit Sub
					Dim Exif As UNI_Tiff = pic.ExifObject
					If Exif Is Nothing Then Exit Sub
					Dim Page0 As UNI_IFD = Exif.Page(0)
					If Page0 IsNot Nothing Then
						.ExifMake = TagText(Page0, ExifTag.Make)
						.ExifModel = TagText(Page0, ExifTag.Model)
						.ExifArtist = TagText(Page0, ExifTag.Artist)
					End If
					' The Exif IFD is requested only after ExifExists confirms it, so a file with
					' only a first IFD keeps its date and exposure fields unchanged.
					Dim ExifIFD As UNI_IFD = If(Exif.ExifExists(), Exif.ExifIFD(), Nothing)
					If ExifIFD IsNot Nothing Then
						.ExifDateTimeOriginal = RenraRia.Picture.Picture.ConvertExifDateTimeToDate(TagText(ExifIFD, ExifTag.DateTimeOriginal))
						.ExifExposureTime = TagRational(ExifIFD, ExifTag.ExposureTime)
						.ExifFNumber = TagRational(ExifIFD, ExifTag.FNumber)
						.ExifFocalLength = TagRational(ExifIFD, ExifTag.FocalLength)
						Dim Iso As Object = TagFirst(ExifIFD, ExifTag.ISOSpeedRatings)
						' IsNumeric guards CInt, so a non-numeric ISO value leaves the field
						' unchanged instead of throwing.
						If Iso IsNot Nothing AndAlso IsNumeric(Iso) Then .ExifISOSpeedRating = CInt(Iso)
					End If
				End With
			End Using
		Catch ex As Exception
			' Any failure only sets the flag. Fields written before the exception keep their
			' values.
			Info.FileError = True
		End Try
	End Sub

	''' <summary>Erster Wert eines Tags (bei mehreren Werten), sonst Nothing</summary>
	Private Shared Function TagFirst(ByVal IFD As UNI_IFD, ByVal Tag As ExifTag) As Object
		If Not IFD.TagExists(Tag) Then Return Nothing
		Dim Value As Object = IFD.TagValue(Tag)
		' A Byte() counts as a single value because TagText decodes it as text. Any other array
		' yields its first element, and an empty array yields Nothing.
		If TypeOf Value Is Array AndAlso Not TypeOf Value Is Byte() Then
			If DirectCast(Value, Array).Length = 0 Then Return Nothing
			Return DirectCast(Value, Array).GetValue(0)
		End If
		Return Value
	End Function

	''' <summary>Text eines Tags ohne abschließende Null- und Leerzeichen</summary>
	Private Shared Function TagText(ByVal IFD As UNI_IFD, ByVal Tag As ExifTag) As String
		Dim Value As Object = TagFirst(IFD, Tag)
		If Value Is Nothing Then Return ""
		' Byte text is decoded with the system's default ANSI code page. Trailing NUL and space
		' characters are cut, so "ABC \0\0" becomes "ABC".
		If TypeOf Value Is Byte() Then Return Text.Encoding.Default.GetString(DirectCast(Value, Byte())).TrimEnd(ChrW(0), " "c)
		Return CStr(Value).TrimEnd(ChrW(0), " "c)
	End Function

	''' <summary>Bruch eines Tags (Rational), sonst Nothing</summary>
	Private Shared Function TagRational(ByVal IFD As UNI_IFD, ByVal Tag As ExifTag) As Bruch
		' TryCast returns Nothing when the first value is not a Bruch, so a missing or differently
		' typed tag never throws here.
		Return TryCast(TagFirst(IFD, Tag), Bruch)
	End Function

End Class
End Namespace
