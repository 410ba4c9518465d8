Imports System.IO
Imports RenraRia.Picture
Imports RenraRia.Picture.XMP
Imports RenraRia.Types

Partial Public Class frmProcess
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Runs one miscellaneous batch task on a picture and returns the action carried out, or
	''' NoAction when the task could not be applied. Region export and AF-area export write new
	''' picture files; the DPI task changes SourcePicture itself. Branches that find nothing to work
	''' on, such as missing XMP or EXIF, return MiscTask.Action rather than NoAction.
	''' </summary>
	Private Function RunMiscAction(SourcePicture As RenraRia.Picture.Picture, SourceIPTC As IPTC, SourceExif As RenraRia.Picture.Tiff, SourceXMP As RenraRia.Picture.XMP.Document, MiscTask As Batch.Misc) As Batch.MiscAction
		Select Case MiscTask.Action

			Case Batch.MiscAction.XMPImportTile
				'
				' XMP Tile Import
				' ---------------

				Dim Tile As XMP.Document = DirectCast(MiscTask.Data, XMP.Document)
				' MiscTask.Data must hold an XMP document. DirectCast throws for any other type,
				' and Nothing returns NoAction.
				If Tile Is Nothing Then Return Batch.MiscAction.NoAction

				' Any failure while merging the tile is reported only as NoAction.
				Try
					SourceXMP.ImportXMP(Tile)
					Return Batch.MiscAction.XMPImportTile
				Catch ex As Exception
					Return Batch.MiscAction.NoAction
				End Try

			Case Batch.MiscAction.XMPFace2PicFile, Batch.MiscAction.XMPPet2PicFile
				'
				' XMP Face/Pet rectangle export
				' -----------------------------
				'

				If SourceXMP Is Nothing Then Return MiscTask.Action

				' MWGType is set for both actions that can reach this branch.
				Dim MWGType As XMP.MWGRegionType
				Dim rlt As New List(Of String)

				Select Case MiscTask.Action
					Case Batch.MiscAction.XMPFace2PicFile
						MWGType = XMP.MWGRegionType.Face
					Case Batch.MiscAction.XMPPet2PicFile
						MWGType = XMP.MWGRegionType.Pet
				End Select

				'
				' Export bitmaps
				'

				Dim Regions As List(Of XMP.XMP_MWG_ExportRegions.ImageRegionInfo) =
					XMP.XMP_MWG_ExportRegions.ExportBitmaps(SourcePicture, MWGType, True, SourceXMP.DataBase, rlt, rlt)
				' rlt is passed as both list arguments, so everything ExportBitmaps adds to either
				' one ends up in a single list. That list is later used as the set of keywords
				' stripped from the IPTC copy.
				If Regions.Count = 0 Then Return Batch.MiscAction.NoAction

				'
				' Folder or file
				' --------------
				'

				Dim NoFile As Boolean = False

				' $picturepath$\
				' $ifpoutput[$filepath$\][$filename$[' - $IPTC2EN(2:05)$]]
				' $picturepath$\[' - $IPTC2EN(2:05)$]\
				' $ifpoutput[$filepath$\][$filename$[' - $IPTC2EN(2:05)$]]$ifpi[\]
				Select Case True
					' NoFile decides whether MiscTask.Value names a folder, which gets a file name
					' appended, or a file. A template with variables counts as a folder when it
					' ends in "]", or when it has no ".", no "*" and no extension. A plain value
					' without $, ; or ] is always a folder, so "C:\out" becomes "C:\out\Picture
					' *.jpg" for a source Picture.jpg.
					Case MiscTask.Value.Contains("$")
						If MiscTask.Value.EndsWith("]") = True Then NoFile = True
						If (MiscTask.Value.ToLower.Contains(".") = False) AndAlso (MiscTask.Value.ToLower.Contains("*") = False) AndAlso
						   (String.IsNullOrEmpty(Path.GetExtension(MiscTask.Value)) = True) Then NoFile = True
					Case MiscTask.Value.Contains(";")
						If String.IsNullOrEmpty(Path.GetExtension(MiscTask.Value)) = True Then NoFile = True
					Case MiscTask.Value.Contains("]")
						If String.IsNullOrEmpty(Path.GetExtension(MiscTask.Value)) = True Then NoFile = True
						If MiscTask.Value.EndsWith("]") = True Then NoFile = True
					Case Else
						NoFile = True
				End Select

				'
				' Destination path
				' ----------------
				'

				' $filepathnoroot$     ''
				' $filepath$\         'C:\xyz\'
				' $filepath$\$filename$.*             'C:\xyz\Picture.jpg'
				' $filepath$\$filename$[_$XMPsubject1$].* 'C:\xyz\Picture_sun.jpg'
				' $ifpoutput[$filepath$\][$filename$]$ifpi[\][$filename$[_$XMPsubject1$]].* 'C:\xyz\xyz\Picture\Picture_sun.jpg'

				Dim DstPath As String = ReplaceTagVars(RenraRia.Path.Normalize(MiscTask.Value), SourceExif, SourceIPTC, SourcePicture.FileInfo.FullName)
				If NoFile = True Then DstPath = Path.Combine(DstPath, Path.GetFileNameWithoutExtension(SourcePicture.FileName) & " *" & Path.GetExtension(SourcePicture.FileName))

				Dim DstExtension As String = Path.GetExtension(MiscTask.Value)
				' An extension that contains "]" is treated as part of a template rather than a
				' file type, so the source file's lower-case extension is used instead.
				If String.IsNullOrEmpty(DstExtension) = True OrElse DstExtension.Contains("]") Then DstExtension = SourcePicture.FileInfo.Extension.ToLower

				'
				' Create IPTC data
				'

				Dim IPTCRaw As IPTC = Nothing
				Dim IPTCData As Binary = Nothing
				' A new IPTC object is built from the source data, and the keywords collected in
				' rlt are removed from it. The resulting bytes are kept in IPTCData as the
				' starting point for every exported file.
				If SourceIPTC IsNot Nothing Then
					IPTCRaw = New IPTC(SourceIPTC.Data, SourceIPTC.EscapeSequenceList)
					ClearIPTCFromKeywords(IPTCRaw, rlt)
					IPTCData = IPTCRaw.Data
				End If

				'
				' Create XMP data
				'

				Dim XMPData As XMP.Document = SourceXMP.CloneMe

				' Create a logical XMP structure and store it as the final XMP structure
				Dim Rs As New List(Of XMP.MWGRegion)
				' Only the MWG regions of the exported bitmaps are collected for the conversion
				' below.
				For i As Integer = 0 To Regions.Count - 1
					Rs.Add(Regions.Item(i).Region)
				Next

				' ConvertFromMWG is given the clone's database, and Delete(False) runs on it
				' before any file is built. Every exported file then receives XMPData as it stands
				' after this step.
				Dim cfl As XMP.ConvertFromMWG = New XMP.ConvertFromMWG(Rs.ToArray, XMPData.DataBase)
				cfl.Delete(False) : cfl = Nothing

				'
				' Process the 'images'
				' --------------------
				'

				For x As Integer = 0 To Regions.Count - 1

					' Region variables such as %name% and %label% are resolved separately for each
					' region, so each region can get its own file name. The result is passed to
					' NormPath with the source picture's folder as the base.
					Dim DstFullName As String = ReplaceTagVarsMWGRegion(DstPath, Regions.Item(x).Region)
					Dim BasePath As String = Path.GetDirectoryName(SourcePicture.FileName)
					Dim pn As String = Nothing
					Dim DstImageFile As String = RenraRia.Path.NormPath(DstFullName, BasePath, pn)

					'
					' Create image
					' ------------
					'

					Dim Pic As Picture = Nothing
					' A missing extension is filled in from DstExtension. A present extension
					' replaces DstExtension instead, and that value carries over to later regions
					' in the loop.
					If String.IsNullOrEmpty(Path.GetExtension(DstImageFile)) = True Then
						DstImageFile &= DstExtension
					Else
						DstExtension = Path.GetExtension(DstImageFile)
					End If

					' Create image

					Select Case DstExtension.ToLower

						' Each extension picks an encoder, and quality 97 with 4:4:4 subsampling
						' is passed wherever the constructor takes them. Any extension not listed,
						' including ".jpeg", is written as JPEG.
						Case ".jpg"

							Dim Jpg As New JPEG(Regions.Item(x).Image, 97, SubSampling.Sampling_4_4_4, False)
							Pic = New Picture(Jpg, RenraRia.Picture.Type.JPEG)

						Case ".png"

							Dim Png As New PNG(Regions.Item(x).Image)
							Pic = New Picture(Png, RenraRia.Picture.Type.PNG)

						Case ".tif"

							Dim Tif As New Tiff(Regions.Item(x).Image, Tiff.Compression.LZW, 97)
							Pic = New Picture(Tif, RenraRia.Picture.Type.TIFF)

						Case ".bmp"

							Dim BmpImg As New BMP(Regions.Item(x).Image, BMP.BitmapCompressionMode.RGB, 97, SubSampling.Sampling_4_4_4)
							Pic = New Picture(BmpImg, RenraRia.Picture.Type.BMP)

						Case ".webp"

							Dim WebP As New WebP(Regions.Item(x).Image, 97, False)
							Pic = New Picture(WebP, RenraRia.Picture.Type.WEBP)

						Case ".wdp", ".hdp", ".jxr"

							' For JPEG XR, the last constructor flag depends on the region shape:
							' True for circle regions, False otherwise.
							If Regions.Item(x).Region.Data.Type = Tiff.AFData.DrawType.Circle Then
								Dim Jpx1 As New JPEGXR(Regions.Item(x).Image, 97, SubSampling.Sampling_4_4_4, True, True) ' png
								Pic = New Picture(Jpx1, RenraRia.Picture.Type.JPEGXR)
							Else
								Dim Jpx1 As New JPEGXR(Regions.Item(x).Image, 97, SubSampling.Sampling_4_4_4, True, False) ' jxr
								Pic = New Picture(Jpx1, RenraRia.Picture.Type.JPEGXR)
							End If

						Case Else

							Dim Jpg As New JPEG(Regions.Item(x).Image, 97, SubSampling.Sampling_4_4_4, False)
							Pic = New Picture(Jpg, RenraRia.Picture.Type.JPEG)

					End Select

					If Pic Is Nothing Then Continue For

					' EXIF is imported from the source. Orientation is then reset to 1, the EXIF
					' value for no rotation, so viewers show the exported pixels as stored.
					' SubjectArea is removed because its coordinates describe the source image.
					Pic.ExifImport(SourceExif)
					If Pic.HasExif(False) = True Then

						Dim ExifData As Tiff = Pic.ExifObject
						Dim IFD As RenraRia.Picture.IFD = ExifData.Page(0)
						IFD.TagDelete(ExifTag.Orientation)
						IFD.TagAdd(ExifTag.Orientation, 1, TIFF_IFDType.UNKNOWN)
						IFD = Nothing

						If ExifData.ExifExists = True Then
							ExifData.GetIFDByDef(IFDPos.ExifIFD).TagDelete(ExifTag.SubjectArea)
						End If

						ExifData = Nothing

						' The EXIF thumbnail is regenerated from the new image in always-create
						' mode, so it matches the exported picture.
						Pic.ThumbnailCreate(ThumbType.Exif, JPEG.ThumbCreate.Allways)

					End If

					'
					' Set IPTC, XMP and save the result
					' ---------------------------------
					'

					If SourceIPTC IsNot Nothing Then

						' IPTC
						IPTCRaw = New IPTC(IPTCData, IPTCRaw.EscapeSequenceList)

						' IPTC keywords
						Dim x1 As XMP.MWGRegion = Regions.Item(x).Region
						' IPTCRaw is rebuilt from the IPTCData snapshot for each region, so
						' keywords added for one region do not carry into the next. The region's
						' trimmed title and name are then added as keywords.
						If String.IsNullOrWhiteSpace(x1.Title) = False Then IPTCRaw.TagAdd(IPTCApplicationTag.KEYWORDS, x1.Title.Trim)
						If String.IsNullOrWhiteSpace(x1.Name) = False Then IPTCRaw.TagAdd(IPTCApplicationTag.KEYWORDS, x1.Name.Trim)

						Pic.IPTCObject = IPTCRaw.Data

					End If

					' Every exported file gets the same XMPData instance.
					Pic.XMPDocument = XMPData

					Try

						' Modifizierung folder, no more wildcard
						Dim DstImageDirectory As String = Path.GetDirectoryName(DstImageFile)
						' Missing destination folders are created before saving.
						If Directory.Exists(DstImageDirectory) = False Then AppFunctions.CreateDirectory(DstImageDirectory)

						' image exist
						If File.Exists(DstImageFile) = True Then
							' When the target already exists, another name is tried.
							' "C:\out\Face.jpg" first becomes "C:\out\Face (.jpg". If that also
							' exists, a goes to 3, and the next tries are "C:\out\Face)3(.jpg",
							' "C:\out\Face)4(.jpg" and so on until a free name is found.
							Dim r As String = Path.Combine(DstImageDirectory, Path.GetFileNameWithoutExtension(DstImageFile))
							Dim s As String = Path.GetExtension(DstImageFile) : Dim a As Integer = 2 : Dim b As String = r & " (" & s
							While File.Exists(b) = True : a += 1 : b = r & ")" & a.ToString & "(" & s : End While
							DstImageFile = b
						End If

						' A save error propagates after Finally has disposed Pic, so one failing
						' region stops the remaining regions.
						Pic.Save(DstImageFile)

					Catch ex As Exception
						Throw ex
					Finally
						Pic.Dispose()
					End Try

					'
					' Done.
					' -----
					'

				Next

				' Reached only after every region has been saved.
				Return MiscTask.Action

			' AF-area export draws the camera's autofocus areas over a copy of the first image and
			' saves the result as a new picture file. Each step is written to the protocol log.
			Case Batch.MiscAction.ExifAFArea2PicFile
				'
				' EXIF AF-Area export
				' -------------------
				'

				If SourceExif Is Nothing Then Return MiscTask.Action

				'
				' Create markers
				' --------------
				'

				AppFunctions.ProtokollAppendText("AF-Areas: " & Path.GetFileName(SourcePicture.FileName))
				AppFunctions.ProtokollAppendText("Process the AF-Areas")

				Dim AFData As Tiff.AFData() = SourceExif.GetAFData()
				' Missing AF data is logged and treated as handled, so the branch returns
				' MiscTask.Action.
				If (AFData Is Nothing) OrElse (AFData.Length = 0) Then AppFunctions.ProtokollAppendText("File has no AF-Areas") : Return MiscTask.Action

				AppFunctions.ProtokollAppendText("AF-Areas found")

				' Bitmap(0) supplies the background as well as the size and resolution of the
				' marker bitmap.
				Dim TmpBmp As Bitmap = SourcePicture.Bitmap(0)
				AppFunctions.ProtokollAppendText("Image pixel format")

				Dim TmpBmpFormat As System.Drawing.Imaging.PixelFormat = TmpBmp.PixelFormat
				' Graphics.FromImage cannot draw on indexed formats. The marker bitmap therefore
				' uses 24-bit RGB, except when the source format has the Alpha or PAlpha bit, in
				' which case the source format is kept.
				If (TmpBmpFormat And System.Drawing.Imaging.PixelFormat.Indexed) <> 0 Then TmpBmpFormat = Imaging.PixelFormat.Format24bppRgb
				If (TmpBmpFormat And System.Drawing.Imaging.PixelFormat.Alpha) <> 0 Then
					TmpBmpFormat = TmpBmp.PixelFormat
				ElseIf (TmpBmpFormat And System.Drawing.Imaging.PixelFormat.PAlpha) <> 0 Then
					TmpBmpFormat = TmpBmp.PixelFormat
				Else
					TmpBmpFormat = Imaging.PixelFormat.Format24bppRgb
				End If

				AppFunctions.ProtokollAppendText("Create the bitmap")

				Dim MarkerBmp As New System.Drawing.Bitmap(TmpBmp.Width, TmpBmp.Height, TmpBmpFormat)

				AppFunctions.ProtokollAppendText("Set the bitmaps resolution")

				' Copying the resolution keeps the saved picture's DPI equal to the source's.
				MarkerBmp.SetResolution(TmpBmp.HorizontalResolution, TmpBmp.VerticalResolution)

				'
				' Coordinates transformation
				' --------------------------
				'

				AppFunctions.ProtokollAppendText("Coordinates transformation")

				Dim MarkerBoxPenSize As Single = 2.0F ' Pen size
				Dim TmpSingleSize As Integer
				' A square image counts as landscape. The pen grows with the longer side once it
				' exceeds 480 pixels: 6000 pixels gives 2 × 6000 / 480 = 25, and active areas use
				' double that, 50.
				Dim Landscape As Boolean = ((TmpBmp.Width / TmpBmp.Height) >= 1.0)
				If Landscape = True Then TmpSingleSize = TmpBmp.Width Else TmpSingleSize = TmpBmp.Height
				If TmpSingleSize > 480 Then MarkerBoxPenSize *= (TmpSingleSize / 480I)

				AppFunctions.ProtokollAppendText("")

				Dim Rot As JPEG.RotateDegrees = JPEG.RotateDegrees.Rotate_0
				' Landscape-image with AF-Areas on portrait-sized picture's
				Dim PicLandscapeAFAreas As Boolean = False

				' Picture orientations

				' First we need to remove the orientation
				' Because we need to compare sizes to the sizes on which the AF-Areas were setted

				Select Case SourceExif.Orientation
					' A portrait image tagged Normal gets a 90-degree turn and is marked as
					' carrying landscape AF areas. Rotate90, Rotate180 and Rotate270 map to the
					' same turn, and the four mirrored orientations leave Rot at 0.
					Case TiffOrientation.Normal
						If Landscape = False Then
							Rot = JPEG.RotateDegrees.Rotate_90 : PicLandscapeAFAreas = True
						Else
							' Normal Landscape
						End If
					Case TiffOrientation.Rotate90 : Rot = JPEG.RotateDegrees.Rotate_90
					Case TiffOrientation.Rotate180 : Rot = JPEG.RotateDegrees.Rotate_180
					Case TiffOrientation.Rotate270 : Rot = JPEG.RotateDegrees.Rotate_270

					Case TiffOrientation.MirrorHorizontal
					Case TiffOrientation.MirrorVertical
					Case TiffOrientation.MirrorHorizontalRotate270
					Case TiffOrientation.MirrorHorizontalRotate90

				End Select

				Dim BoxPenColor As Color
				' The box colour encodes two facts. Orange or red means AF areas were mapped from
				' a landscape layout onto a portrait image, and light green or yellow means
				' otherwise. The first colour of each pair is used when AFData(0) reports the
				' original picture size; only the first entry decides.
				If PicLandscapeAFAreas = True Then
					If AFData(0).OriginalPictureSize = True Then BoxPenColor = Color.Orange Else BoxPenColor = Color.Red
				Else
					If AFData(0).OriginalPictureSize = True Then BoxPenColor = Color.LightGreen Else BoxPenColor = Color.Yellow
				End If

				'
				' Process the AF-Areas
				' --------------------
				'

				AppFunctions.ProtokollAppendText("Processing the AF-Areas")

				' Rotate to nornal orientation and draw the AF-Areas
				' --------------------------------------------------

				Using Gfx As Graphics = Graphics.FromImage(MarkerBmp)
					' The hatch fills the pen with a dotted diamond pattern of black and the
					' chosen colour at alpha 200.
					Using BoxPenBrush As New Drawing2D.HatchBrush(Drawing2D.HatchStyle.DottedDiamond, Color.Black, Color.FromArgb(200, BoxPenColor))
						Using BoxPen As New Pen(BoxPenBrush, MarkerBoxPenSize)
							Using BoxPenBothSize As New Pen(BoxPenBrush, MarkerBoxPenSize * 2I)

								' The source is drawn unscaled first so the rectangles end up on
								' top of it.
								Gfx.DrawImageUnscaled(TmpBmp, 0, 0)

								Dim BmpSize As Size
								' For 90- and 270-degree turns, width and height are swapped. Each
								' AF area is scaled to that unrotated size and then rotated into
								' the bitmap's layout.
								If Rot = JPEG.RotateDegrees.Rotate_90 OrElse
								   Rot = JPEG.RotateDegrees.Rotate_270 Then
									BmpSize = New Size(TmpBmp.Height, TmpBmp.Width)
								Else
									BmpSize = TmpBmp.Size
								End If

								AppFunctions.ProtokollAppendText("Drawing the AF-Areas")
								For i As Integer = 0 To AFData.Length - 1
									' Areas that are neither active nor preferred are skipped.
									' Active areas get the double-width pen, and preferred ones
									' get the normal pen.
									If AFData(i).Active = False AndAlso AFData(i).Preference = False Then Continue For
									If AFData(i).Active = True Then
										Gfx.DrawRectangle(BoxPenBothSize, AFData(i).Scale(BmpSize).Rotate(Rot).Bounds)
									Else
										Gfx.DrawRectangle(BoxPen, AFData(i).Scale(BmpSize).Rotate(Rot).Bounds)
									End If
								Next

							End Using
						End Using
					End Using
				End Using

				'
				' Folder or file
				' --------------
				'

				AppFunctions.ProtokollAppendText("Destination path evaluation")

				' Uses the same folder-or-file rule as the region export above.
				Dim NoFile As Boolean = False

				' $picturepath$\
				' $ifpoutput[$filepath$\][$filename$[' - $IPTC2EN(2:05)$]]
				' $picturepath$\[' - $IPTC2EN(2:05)$]\
				' $ifpoutput[$filepath$\][$filename$[' - $IPTC2EN(2:05)$]]$ifpi[\]
				Select Case True
					Case MiscTask.Value.Contains("$")
						If MiscTask.Value.EndsWith("]") = True Then NoFile = True
						If (MiscTask.Value.ToLower.Contains(".") = False) AndAlso (MiscTask.Value.ToLower.Contains("*") = False) AndAlso
						   (String.IsNullOrEmpty(Path.GetExtension(MiscTask.Value)) = True) Then NoFile = True
					Case MiscTask.Value.Contains(";")
						If String.IsNullOrEmpty(Path.GetExtension(MiscTask.Value)) = True Then NoFile = True
					Case MiscTask.Value.Contains("]")
						If String.IsNullOrEmpty(Path.GetExtension(MiscTask.Value)) = True Then NoFile = True
						If MiscTask.Value.EndsWith("]") = True Then NoFile = True
					Case Else
						NoFile = True
				End Select

				AppFunctions.ProtokollAppendText("")

				'
				' Destination path
				' ----------------
				'

				' $filepathnoroot$     ''
				' $filepath$\         'C:\xyz\'
				' $filepath$\$filename$.*             'C:\xyz\Picture.jpg'
				' $filepath$\$filename$[_$XMPsubject1$].* 'C:\xyz\Picture_sun.jpg'
				' $ifpoutput[$filepath$\][$filename$]$ifpi[\][$filename$[_$XMPsubject1$]].* 'C:\xyz\xyz\Picture\Picture_sun.jpg'

				Dim DstPath As String = ReplaceTagVars(RenraRia.Path.Normalize(MiscTask.Value), SourceExif, SourceIPTC, SourcePicture.FileInfo.FullName)
				' In the folder case, the source name and extension are appended with " *" before
				' the extension.
				If NoFile = True Then DstPath = Path.Combine(DstPath, Path.GetFileNameWithoutExtension(SourcePicture.FileName) & " *" & Path.GetExtension(SourcePicture.FileName))

				Dim DstExtension As String = Path.GetExtension(MiscTask.Value)
				If String.IsNullOrEmpty(DstExtension) = True OrElse DstExtension.Contains("]") Then DstExtension = SourcePicture.FileInfo.Extension.ToLower

				'
				' Create IPTC data
				'

				AppFunctions.ProtokollAppendText("Create IPTC data")

				Dim IPTCRaw As IPTC = Nothing
				Dim IPTCData As Binary = Nothing
				If SourceIPTC IsNot Nothing Then
					IPTCRaw = New IPTC(SourceIPTC.Data, SourceIPTC.EscapeSequenceList)
					IPTCData = IPTCRaw.Data
				End If

				'
				' Create XMP data
				'

				AppFunctions.ProtokollAppendText("Create XMP data")

				Dim XMPData As XMP.Document = Nothing
				If SourceXMP IsNot Nothing Then XMPData = SourceXMP.CloneMe

				'
				' Process the picture file
				' ------------------------
				'

				Dim DstFullName As String = ReplaceTagVars(DstPath, SourceExif, SourceIPTC, "")
				Dim BasePath As String = Path.GetDirectoryName(SourcePicture.FileName)
				Dim pn As String = Nothing
				' The path goes through ReplaceTagVars a second time, without a file name, and is
				' then normalised against the source folder.
				Dim DstImageFile As String = RenraRia.Path.NormPath(DstFullName, BasePath, pn)
				AppFunctions.ProtokollAppendText("Destination path and filename: " & DstImageFile)

				'
				' Create image
				' ------------
				'

				Dim Pic As Picture = Nothing
				' Uses the same extension handling as the region export, run once for the single
				' output file.
				If String.IsNullOrEmpty(Path.GetExtension(DstImageFile)) = True Then
					DstImageFile &= DstExtension
				Else
					DstExtension = Path.GetExtension(DstImageFile)
				End If

				' Create image

				Select Case DstExtension.ToLower

					Case ".jpg"

						AppFunctions.ProtokollAppendText(".JPEG format modul initialization - disabled lossless data compression")

						Dim JpgImg As New JPEG(MarkerBmp, 97, SubSampling.Sampling_4_4_4, False)
						Pic = New Picture(JpgImg, RenraRia.Picture.Type.JPEG)

					Case ".png"

						AppFunctions.ProtokollAppendText(".PNG format modul initialization")

						Dim PngImg As New PNG(MarkerBmp)
						Pic = New Picture(PngImg, RenraRia.Picture.Type.PNG)

					Case ".tif"

						AppFunctions.ProtokollAppendText(".TIFF format modul initialization - with lossless data compression")

						Dim TiffImg As New Tiff(MarkerBmp, Tiff.Compression.LZW, 97)
						Pic = New Picture(TiffImg, RenraRia.Picture.Type.TIFF)

					Case ".bmp"

						AppFunctions.ProtokollAppendText(".BITMAP format modul initialization - with lossless data compression")

						Dim BmpImg As New BMP(MarkerBmp, BMP.BitmapCompressionMode.RGB, 97, SubSampling.Sampling_4_4_4)
						Pic = New Picture(BmpImg, RenraRia.Picture.Type.BMP)

					Case ".webp"

						AppFunctions.ProtokollAppendText(".WEBP format modul initialization - disabled lossless data compression")

						Dim WebP As New WebP(MarkerBmp, 97, False)
						Pic = New Picture(WebP, RenraRia.Picture.Type.WEBP)

					Case ".wdp", ".hdp", ".jxr"

						AppFunctions.ProtokollAppendText(".JPEGXR format modul initialization")

						' Here the JPEG XR flag follows the marker bitmap's alpha channel rather
						' than a region shape.
						If (MarkerBmp.PixelFormat And Drawing.Imaging.PixelFormat.Alpha) <> 0 OrElse
					   (MarkerBmp.PixelFormat And Drawing.Imaging.PixelFormat.PAlpha) <> 0 Then

							Dim Jpx1 As New JPEGXR(MarkerBmp, 97, SubSampling.Sampling_4_4_4, True, True) ' png
							Pic = New Picture(Jpx1, RenraRia.Picture.Type.JPEGXR)

						Else

							Dim Jpx1 As New JPEGXR(MarkerBmp, 97, SubSampling.Sampling_4_4_4, True, False) ' jxr
							Pic = New Picture(Jpx1, RenraRia.Picture.Type.JPEGXR)

						End If

					Case Else

						AppFunctions.ProtokollAppendText(".JPEG format modul initialization - disabled lossless data compression")

						Dim JpgImg As New JPEG(MarkerBmp, 97, SubSampling.Sampling_4_4_4, False)
						Pic = New Picture(JpgImg, RenraRia.Picture.Type.JPEG)

				End Select

				AppFunctions.ProtokollAppendText("Recreate the metadata")

				' Orientation is reset to 1 as in the region export, but SubjectArea is kept in
				' this branch.
				Pic.ExifImport(SourceExif)

				If Pic.HasExif(False) = True Then

					Dim ExifData As Tiff = Pic.ExifObject
					Dim IFD As RenraRia.Picture.IFD = ExifData.Page(0)
					IFD.TagDelete(ExifTag.Orientation)
					IFD.TagAdd(ExifTag.Orientation, 1, TIFF_IFDType.UNKNOWN)
					IFD = Nothing
					ExifData = Nothing

					AppFunctions.ProtokollAppendText("")
					Pic.ThumbnailCreate(ThumbType.Exif, JPEG.ThumbCreate.Allways)

				End If

				' The IPTC data goes in as copied from the source, with no keyword removal.
				If SourceIPTC IsNot Nothing Then
					IPTCRaw = New IPTC(IPTCData, IPTCRaw.EscapeSequenceList)
					Pic.IPTCObject = IPTCRaw.Data
				End If

				' XMP is attached only when the source had XMP.
				If XMPData IsNot Nothing Then
					AppFunctions.ProtokollAppendText("Create XMP data")
					Pic.XMPDocument = XMPData
				End If

				Try

					' Modifizierung folder, no more wildcard
					Dim DstImageDirectory As String = Path.GetDirectoryName(DstImageFile)
					If Directory.Exists(DstImageDirectory) = False Then AppFunctions.ProtokollAppendText("Create destination directory: " & DstImageDirectory) : AppFunctions.CreateDirectory(DstImageDirectory)

					' check if file exist
					AppFunctions.ProtokollAppendText("Check if file exists")
					' Uses the same collision naming as the region export.
					If File.Exists(DstImageFile) = True Then
						Dim r As String = Path.Combine(DstImageDirectory, Path.GetFileNameWithoutExtension(DstImageFile))
						Dim s As String = Path.GetExtension(DstImageFile) : Dim a As Integer = 2 : Dim b As String = r & " (" & s
						While File.Exists(b) = True : a += 1 : b = r & ")" & a.ToString & "(" & s : End While
						DstImageFile = b
					End If

					AppFunctions.ProtokollAppendText("Save the new file as: " & DstImageFile)
					Pic.Save(DstImageFile)

				Catch ex As Exception
					' The failure is logged before the exception propagates, and Finally still
					' disposes Pic.
					AppFunctions.ProtokollAppendText("FAILED to save the new file as: " & ex.Message)
					Throw ex
				Finally
					Pic.Dispose()
				End Try

			Case Batch.MiscAction.DPI

				' Only digits with optional dots pass this check, for example "300" or "72.5". A
				' value such as "300/1" is rejected before parsing.
				If IsNumeric(MiscTask.Value.Replace(".", "")) = False Then Return Batch.MiscAction.NoAction

				Dim DPIChanged As Boolean = False
				Dim DPI As RenraRia.Picture.DPI = SourcePicture.DPI
				' The value is parsed as a RATIONAL fraction. A result that is not the
				' unsigned-integer fraction type becomes Nothing, and the branch returns NoAction.
				Dim NewDPI As RenraRia.Types.Bruch_UINT = TryCast(RenraRia.Types.Bruch.Parse(MiscTask.Value, RenraRia.Types.Bruch.FractionType.RATIONAL), RenraRia.Types.Bruch_UINT)
				If NewDPI Is Nothing Then Return Batch.MiscAction.NoAction

				' Y receives a clone so the two resolutions are separate objects, and the DPI
				' value is then assigned back to SourcePicture.
				DPI.XResolution = NewDPI : DPI.YResolution = DirectCast(NewDPI.Clone, RenraRia.Types.Bruch)
				SourcePicture.DPI = DPI
				Return Batch.MiscAction.DPI

		End Select

		' Reached by the AF-area branch after saving and by any action not handled above; it
		' returns the requested action unchanged.
		Return MiscTask.Action

	End Function

End Class
