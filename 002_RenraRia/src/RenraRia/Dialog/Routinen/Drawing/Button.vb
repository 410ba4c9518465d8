' Shared drawing helpers of Button: a gray color matrix with its ImageAttributes, plain text and
' image drawing, an aligned image painter that clips to its bounds, and two DrawImageText
' overloads that place an image beside, above, below or under text. The static constructor builds
' GrayAttributes once, and PaintImage and the WinForms Button overload use it to draw the images
' of disabled buttons in gray. Both DrawImageText overloads shrink the given rectangle by 3
' pixels, set up a StringFormat from alignment and wrap options, measure the text, and split the
' space by TextImageRelation. They then hand the image part to PaintImage and finally draw the
' text, with an optional one-pixel shadow drawn first.
Imports RenraRia.Dialog.Routinen
Imports RenraRia.Dialog.Routinen.Drawing
Imports RenraRia.Dialog.Routinen.Drawing.Graphics

Namespace RenraRia.Dialog.Routinen.Drawing
	Partial Public Class Button

#Region "Man_GrayColorMatrix"
		''' <summary>
		''' Shared by all buttons; PaintImage and the Button overload of DrawImageText apply
		''' GrayMatrix through GrayAttributes to draw disabled images in gray.
		''' </summary>
		Public Shared GrayMatrix As System.Drawing.Imaging.ColorMatrix
		Public Shared GrayAttributes As System.Drawing.Imaging.ImageAttributes

		''' <summary>
		''' Runs once before Button is first used. In the matrix each row is an input channel and
		''' each column an output channel, so the red, green and blue outputs all get 0.3*R + 0.59*G
		''' + 0.11*B. Alpha is copied and no offset is added, which turns every pixel into a gray of
		''' that weighted sum while keeping its transparency.
		''' </summary>
		Shared Sub New()
			'Instantiate the matrix
			GrayMatrix = New System.Drawing.Imaging.ColorMatrix(New Single()() {New Single() {0.3F, 0.3F, 0.3F, 0, 0}, New Single() {0.59F, 0.59F, 0.59F, 0, 0}, New Single() {0.11F, 0.11F, 0.11F, 0, 0}, New Single() {0, 0, 0, 1, 0}, New Single() {0, 0, 0, 0, 1}})

			GrayAttributes = GenerateImageAttributes(GrayMatrix)
		End Sub

		''' <summary>
		''' Wraps the matrix in a new ImageAttributes that the caller owns.
		''' </summary>
		Public Overloads Shared Function GenerateImageAttributes(ByVal Matrix As System.Drawing.Imaging.ColorMatrix) As System.Drawing.Imaging.ImageAttributes
			Dim IA As New System.Drawing.Imaging.ImageAttributes
			IA.SetColorMatrix(Matrix)
			Return IA
		End Function
#End Region

#Region "GrafikBilder malen"
		''' <summary>
		''' Draws one string, centred vertically and aligned horizontally by Stil, in Rechteck
		''' shrunk by 2 pixels per side. Without MultiLine the text stays on one line, and
		''' ShowEllipsis cuts it with an ellipsis when it does not fit. The brush and the format are
		''' created and disposed on each call.
		''' </summary>
		Public Shared Sub DrawText(Grafik As System.Drawing.Graphics, Rechteck As Rectangle, Font As Font, Text As String, BrushColor As Color, Stil As StringAlignment, MultiLine As Boolean,
			ShowEllipsis As Boolean)

			Dim stringRect As Rectangle = System.Drawing.Rectangle.Inflate(Rechteck, -2, -2)
			Using textFormat = New StringFormat()

				Using stringBrush = New SolidBrush(BrushColor)
					With textFormat
						If Not MultiLine Then .FormatFlags = StringFormatFlags.NoWrap
						.LineAlignment = StringAlignment.Center
						.Alignment = Stil
						If ShowEllipsis Then .Trimming = StringTrimming.EllipsisCharacter
					End With

					Grafik.DrawString(Text, Font, stringBrush, stringRect, textFormat)
				End Using
			End Using
		End Sub

		''' <summary>
		''' Draws Bild at its natural size, aligned by Anordnung inside Rechteck shrunk by 2 pixels
		''' per side, with no clipping, so a larger image spills past the area. Centring uses
		''' &gt;&gt;1 on the spare space: an area 20 wide and an image 16 wide put the image 2
		''' pixels in, and an image 5 wider than the area starts 3 pixels left of it because the
		''' shift rounds down. Alignment values outside the nine cases draw nothing.
		''' </summary>
		Public Shared Sub DrawImage(Grafik As System.Drawing.Graphics, Rechteck As Rectangle, Bild As System.Drawing.Image, Optional Anordnung As System.Drawing.ContentAlignment = System.Drawing.ContentAlignment.MiddleCenter)
			Dim Bereich As Rectangle = System.Drawing.Rectangle.Inflate(Rechteck, -2, -2)

			'imageRect' is calculated for the specified 'imageAlign'
			Select Case Anordnung
				Case System.Drawing.ContentAlignment.BottomCenter
					' Bottom-aligned cases put the image's bottom edge on the bottom of the area:
					' y = area height - image height + area top.
					Grafik.DrawImage(Bild, ((Bereich.Width - Bild.Width) >> 1) + Bereich.X, Bereich.Height - Bild.Height + Bereich.Y, Bild.Width, Bild.Height)
				Case System.Drawing.ContentAlignment.BottomLeft
					Grafik.DrawImage(Bild, Bereich.X, Bereich.Height - Bild.Height + Bereich.Y, Bild.Width, Bild.Height)
				Case System.Drawing.ContentAlignment.BottomRight
					Grafik.DrawImage(Bild, Bereich.Width - Bild.Width + Bereich.X, Bereich.Height - Bild.Height + Bereich.Y, Bild.Width, Bild.Height)
				Case System.Drawing.ContentAlignment.MiddleCenter
					' MiddleCenter centres in both directions by adding the halved spare space to
					' the area origin.
					Grafik.DrawImage(Bild, ((Bereich.Width - Bild.Width) >> 1) + Bereich.X, ((Bereich.Height - Bild.Height) >> 1) + Bereich.Y, Bild.Width, Bild.Height)
				Case System.Drawing.ContentAlignment.MiddleLeft
					Grafik.DrawImage(Bild, Bereich.X, ((Bereich.Height - Bild.Height) >> 1) + Bereich.Y, Bild.Width, Bild.Height)
				Case System.Drawing.ContentAlignment.MiddleRight
					Grafik.DrawImage(Bild, Bereich.Width - Bild.Width + Bereich.X, ((Bereich.Height - Bild.Height) >> 1) + Bereich.Y, Bild.Width, Bild.Height)
				Case System.Drawing.ContentAlignment.TopCenter
					Grafik.DrawImage(Bild, ((Bereich.Width - Bild.Width) >> 1) + Bereich.X, Bereich.Y, Bild.Width, Bild.Height)
				Case System.Drawing.ContentAlignment.TopLeft
					Grafik.DrawImage(Bild, Bereich.X, Bereich.Y, Bild.Width, Bild.Height)
				Case System.Drawing.ContentAlignment.TopRight
					Grafik.DrawImage(Bild, Bereich.Width - Bild.Width + Bereich.X, Bereich.Y, Bild.Width, Bild.Height)
			End Select
		End Sub

		''' <summary>
		''' Draws picture at its natural size, aligned inside bounds and clipped to bounds, in color
		''' when enabled and through GrayAttributes when not. The caller's clip is saved and put
		''' back in the Finally block, so it is restored even if drawing throws.
		''' </summary>
		Private Shared Sub PaintImage(graphic As System.Drawing.Graphics, bounds As Rectangle, picture As System.Drawing.Image, Optional alignment As System.Drawing.ContentAlignment = System.Drawing.ContentAlignment.MiddleCenter, Optional enabled As Boolean = True, Optional clip As Boolean = False)
			Dim OldClip As Region = graphic.Clip
			Dim NewClip As New Region(bounds)

			Try
				graphic.Clip = NewClip
				' Enabled: uses the same alignment formulas as DrawImage, applied to bounds
				' without an inset.
				If enabled Then
					Select Case alignment
						Case System.Drawing.ContentAlignment.BottomCenter
							graphic.DrawImage(picture, ((bounds.Width - picture.Width) >> 1) + bounds.X, bounds.Height - picture.Height + bounds.Y, picture.Width, picture.Height)
						Case System.Drawing.ContentAlignment.BottomLeft
							graphic.DrawImage(picture, bounds.X, bounds.Height - picture.Height + bounds.Y, picture.Width, picture.Height)
						Case System.Drawing.ContentAlignment.BottomRight
							graphic.DrawImage(picture, bounds.Width - picture.Width + bounds.X, bounds.Height - picture.Height + bounds.Y, picture.Width, picture.Height)
						Case System.Drawing.ContentAlignment.MiddleCenter
							graphic.DrawImage(picture, ((bounds.Width - picture.Width) >> 1) + bounds.X, ((bounds.Height - picture.Height) >> 1) + bounds.Y, picture.Width, picture.Height)
						Case System.Drawing.ContentAlignment.MiddleLeft
							graphic.DrawImage(picture, bounds.X, ((bounds.Height - picture.Height) >> 1) + bounds.Y, picture.Width, picture.Height)
						Case System.Drawing.ContentAlignment.MiddleRight
							graphic.DrawImage(picture, bounds.Width - picture.Width + bounds.X, ((bounds.Height - picture.Height) >> 1) + bounds.Y, picture.Width, picture.Height)
						Case System.Drawing.ContentAlignment.TopCenter
							graphic.DrawImage(picture, ((bounds.Width - picture.Width) >> 1) + bounds.X, bounds.Y, picture.Width, picture.Height)
						Case System.Drawing.ContentAlignment.TopLeft
							graphic.DrawImage(picture, bounds.X, bounds.Y, picture.Width, picture.Height)
						Case System.Drawing.ContentAlignment.TopRight
							graphic.DrawImage(picture, bounds.Width - picture.Width + bounds.X, bounds.Y, picture.Width, picture.Height)
					End Select
				Else
					' Disabled: the target rectangle is computed with the same formulas, and the
					' whole source image (0,0,width,height in pixels) is drawn into it through
					' GrayAttributes.
					Dim Rec As Rectangle

					Select Case alignment
						Case System.Drawing.ContentAlignment.BottomCenter
							Rec = New Rectangle(((bounds.Width - picture.Width) >> 1) + bounds.X, bounds.Height - picture.Height + bounds.Y, picture.Width, picture.Height)
							graphic.DrawImage(picture, Rec, 0, 0, picture.Width, picture.Height, GraphicsUnit.Pixel, GrayAttributes)
						Case System.Drawing.ContentAlignment.BottomLeft
							Rec = New Rectangle(bounds.X, bounds.Height - picture.Height + bounds.Y, picture.Width, picture.Height)
							graphic.DrawImage(picture, Rec, 0, 0, picture.Width, picture.Height, GraphicsUnit.Pixel, GrayAttributes)
						Case System.Drawing.ContentAlignment.BottomRight
							Rec = New Rectangle(bounds.Width - picture.Width + bounds.X, bounds.Height - picture.Height + bounds.Y, picture.Width, picture.Height)
							graphic.DrawImage(picture, Rec, 0, 0, picture.Width, picture.Height, GraphicsUnit.Pixel, GrayAttributes)
						Case System.Drawing.ContentAlignment.MiddleCenter
							Rec = New Rectangle(((bounds.Width - picture.Width) >> 1) + bounds.X, ((bounds.Height - picture.Height) >> 1) + bounds.Y, picture.Width, picture.Height)
							graphic.DrawImage(picture, Rec, 0, 0, picture.Width, picture.Height, GraphicsUnit.Pixel, GrayAttributes)
						Case System.Drawing.ContentAlignment.MiddleLeft
							Rec = New Rectangle(bounds.X, ((bounds.Height - picture.Height) >> 1) + bounds.Y, picture.Width, picture.Height)
							graphic.DrawImage(picture, Rec, 0, 0, picture.Width, picture.Height, GraphicsUnit.Pixel, GrayAttributes)
						Case System.Drawing.ContentAlignment.MiddleRight
							Rec = New Rectangle(bounds.Width - picture.Width + bounds.X, ((bounds.Height - picture.Height) >> 1) + bounds.Y, picture.Width, picture.Height)
							graphic.DrawImage(picture, Rec, 0, 0, picture.Width, picture.Height, GraphicsUnit.Pixel, GrayAttributes)
						Case System.Drawing.ContentAlignment.TopCenter
							Rec = New Rectangle(((bounds.Width - picture.Width) >> 1) + bounds.X, bounds.Y, picture.Width, picture.Height)
							graphic.DrawImage(picture, Rec, 0, 0, picture.Width, picture.Height, GraphicsUnit.Pixel, GrayAttributes)
						Case System.Drawing.ContentAlignment.TopLeft
							Rec = New Rectangle(bounds.X, bounds.Y, picture.Width, picture.Height)
							graphic.DrawImage(picture, Rec, 0, 0, picture.Width, picture.Height, GraphicsUnit.Pixel, GrayAttributes)
						Case System.Drawing.ContentAlignment.TopRight
							Rec = New Rectangle(bounds.Width - picture.Width + bounds.X, bounds.Y, picture.Width, picture.Height)
							graphic.DrawImage(picture, Rec, 0, 0, picture.Width, picture.Height, GraphicsUnit.Pixel, GrayAttributes)
					End Select
				End If
			Finally
				' Restores the clip that was active before the call, then disposes both regions.
				graphic.Clip = OldClip
				OldClip.Dispose()
				NewClip.Dispose()
			End Try
		End Sub
#End Region

#Region "Schaltflächen"
		''' <summary>
		''' Schaltfläche mit Bild und/oder Text zeichnen
		''' </summary>
		Public Shared Sub DrawImageText(Button As System.Windows.Forms.Button, Grafik As System.Drawing.Graphics, Rahmen As System.Drawing.Rectangle, Brush As System.Drawing.Brush, Optional Bild As System.Drawing.Image = Nothing, _
										Optional Wrapping As Boolean = True, Optional Text3D As ColorButton.Text3DDirection = ColorButton.Text3DDirection.None, Optional TextBrush3D As System.Drawing.Brush = Nothing)
			' A Nothing button draws nothing.
			If Button Is Nothing Then Return

			' All layout happens in Rahmen shrunk by 3 pixels on each side.
			Dim bounds As Rectangle = System.Drawing.Rectangle.Inflate(Rahmen, -3, -3)

			Dim backImage As System.Drawing.Image = Bild
			' Bild overrides the button's own image; Button.Image is used only when Bild is
			' Nothing.
			If backImage Is Nothing Then backImage = Button.Image

			Dim imageSize As System.Drawing.Size
			Dim textSize As System.Drawing.Size

			Using textFormat = New StringFormat()
				' Only non-empty text sets up the format; with empty text it keeps its defaults.
				If Not String.IsNullOrEmpty(Button.Text) Then
					With textFormat
						If Not Wrapping Then .FormatFlags = StringFormatFlags.NoWrap
						' The mnemonic underline is shown on enabled buttons and hidden on
						' disabled ones. AutoEllipsis adds trimming with an ellipsis.
						If Button.Enabled Then .HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Show Else .HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Hide
						If Button.AutoEllipsis Then .Trimming = StringTrimming.EllipsisCharacter

						' Uses the same ContentAlignment to Alignment and LineAlignment mapping as
						' DrawImageTextContainer.DrawImageText.
						Select Case Button.TextAlign
							Case System.Drawing.ContentAlignment.BottomCenter
								.Alignment = StringAlignment.Center
								.LineAlignment = StringAlignment.Far
							Case System.Drawing.ContentAlignment.BottomLeft
								.Alignment = StringAlignment.Near
								.LineAlignment = StringAlignment.Far
							Case System.Drawing.ContentAlignment.BottomRight
								.Alignment = StringAlignment.Far
								.LineAlignment = StringAlignment.Far
							Case System.Drawing.ContentAlignment.MiddleCenter
								.Alignment = StringAlignment.Center
								.LineAlignment = StringAlignment.Center
							Case System.Drawing.ContentAlignment.MiddleLeft
								.Alignment = StringAlignment.Near
								.LineAlignment = StringAlignment.Center
							Case System.Drawing.ContentAlignment.MiddleRight
								.Alignment = StringAlignment.Far
								.LineAlignment = StringAlignment.Center
							Case System.Drawing.ContentAlignment.TopCenter
								.Alignment = StringAlignment.Center
								.LineAlignment = StringAlignment.Near
							Case System.Drawing.ContentAlignment.TopLeft
								.Alignment = StringAlignment.Near
								.LineAlignment = StringAlignment.Near
							Case System.Drawing.ContentAlignment.TopRight
								.Alignment = StringAlignment.Far
								.LineAlignment = StringAlignment.Near
						End Select
					End With
				End If

				' Without an image, imageSize stays empty, so the layouts give the text all of
				' bounds beside a zero-size image.
				If backImage IsNot Nothing Then
					imageSize = backImage.Size
				Else
					imageSize = System.Drawing.Size.Empty
				End If

				'Only return a width as we will draw single line of text
				textSize = Grafik.MeasureString(Button.Text, Button.Font, bounds.Width, textFormat).ToSize()
				'Make Size.Height have TextHeight so text does not get
				'cut off if it is too long
				If textSize.Height > bounds.Height Then textSize.Height = bounds.Height

				' The layout follows the same rules as DrawImageTextContainer.DrawImageText, whose
				' comments trace them with numbers.
				Dim imageRect As Rectangle, stringRect As Rectangle

				' The layout is chosen by the button's own TextImageRelation.
				Select Case Button.TextImageRelation
					' Overlay: image and text both get all of bounds.
					Case System.Windows.Forms.TextImageRelation.Overlay
						stringRect = bounds
						imageRect = bounds

					Case System.Windows.Forms.TextImageRelation.ImageAboveText
						Dim totalImageHeight As Integer = imageSize.Height + textSize.Height
						' When the two heights together are too tall, the text keeps its measured
						' height at the bottom and the image takes the rest above it.
						If totalImageHeight > bounds.Height Then
							Dim Po As New Point(bounds.X, bounds.Y + bounds.Height - textSize.Height)
							stringRect = New Rectangle(Po, New Size(bounds.Width, textSize.Height))
							imageRect = New Rectangle(bounds.Location, New Size(bounds.Width, bounds.Height - stringRect.Height))
						Else
							' VB evaluates the subtraction before >>, so this adds half of the
							' spare height to the image height.
							imageRect = New Rectangle(bounds.Location, New Size(bounds.Width, imageSize.Height + (bounds.Height - totalImageHeight >> 1)))

							Dim Po As New Point(bounds.X, bounds.Y + imageRect.Height)
							stringRect = New Rectangle(Po, New Size(bounds.Width, bounds.Height - imageRect.Height))
						End If

						'If there is no space for the image, then do not draw it.
						If imageRect.Height <= 0 Then imageRect = Rectangle.Empty

					' The mirror of the case above, with the text on top.
					Case System.Windows.Forms.TextImageRelation.TextAboveImage
						Dim totalImageHeight As Integer = imageSize.Height + textSize.Height
						If totalImageHeight > bounds.Height Then
							stringRect = New Rectangle(bounds.Location, New Size(bounds.Width, textSize.Height))
							Dim Po As New Point(bounds.X, bounds.Y + textSize.Height)
							imageRect = New Rectangle(Po, New Size(bounds.Width, bounds.Height - stringRect.Height))
						Else
							stringRect = New Rectangle(bounds.Location, New Size(bounds.Width, textSize.Height + (bounds.Height - totalImageHeight >> 1)))

							Dim Po As New Point(bounds.X, bounds.Y + stringRect.Height)
							imageRect = New Rectangle(Po, New Size(bounds.Width, bounds.Height - stringRect.Height))
						End If

						'If there is no space for the image, then do not draw it.
						If imageRect.Height <= 0 Then imageRect = Rectangle.Empty

					' Image to the left of the text. The image is dropped only when the text is
					' too tall and the widths overflow at the same time.
					Case System.Windows.Forms.TextImageRelation.ImageBeforeText
						Dim totalImageWidth As Integer = imageSize.Width + textSize.Width

                        Dim fits = True

                        If textSize.Height > bounds.Height AndAlso totalImageWidth > bounds.Width Then
                            fits = False
						End If

                        If fits = False Then
							stringRect = bounds
							imageRect = Rectangle.Empty
						Else
                            Dim StringWidth As Integer

							' For an image wider than bounds, the text is narrowed in steps of 10
							' while it still fits the height. The text takes that width on the
							' right and the image the rest on the left.
							If imageSize.Width > bounds.Width Then
								'If the image will not fit, then ignore the text width.
								textSize = Grafik.MeasureString(Button.Text, Button.Font, bounds.Width - imageSize.Width, textFormat).ToSize()
								StringWidth = bounds.Width
								Dim orig As Integer = bounds.Width
                                ' For a bounds width of 0 the loop body runs once, and for a
                                ' negative width not at all; in both cases StringWidth stays at
                                ' bounds.Width.
                                For iWidth = orig To 0 Step -10
                                    textSize = Grafik.MeasureString(Button.Text, Button.Font, iWidth, textFormat).ToSize()
                                    If textSize.Height > bounds.Height Then Exit For
                                    StringWidth = iWidth
                                Next
								' The text takes the right-hand StringWidth pixels, and the image
								' the part to the left of it.
								Dim Po As New Point(bounds.X + bounds.Width - StringWidth, bounds.Y)
								stringRect = New Rectangle(Po, New Size(StringWidth, bounds.Height))
								imageRect = New Rectangle(bounds.Location, New Size(bounds.Width - stringRect.Width, bounds.Height))
							ElseIf totalImageWidth > bounds.Width Then
								' The image fits but the sum does not: the image gets its full
								' width and the text is squeezed into the remainder.
								imageRect = New Rectangle(bounds.Location, New Size(imageSize.Width, bounds.Height))

								Dim Po As New Point(bounds.X + imageRect.Width, bounds.Y)
								stringRect = New Rectangle(Po, New Size(bounds.Width - imageRect.Width, bounds.Height))
							Else
								' Everything fits: the image column is the image width plus half
								' the spare width, and the text gets the rest.
								imageRect = New Rectangle(bounds.Location, New Size(imageSize.Width + (bounds.Width - totalImageWidth >> 1), bounds.Height))

								Dim Po As New Point(bounds.X + imageRect.Width, bounds.Y)
								stringRect = New Rectangle(Po, New Size(bounds.Width - imageRect.Width, bounds.Height))
							End If

							'If there is no space for the image, then do not draw it.
							If imageRect.Height = 0 Then imageRect = Rectangle.Empty
						End If

					' Text before image, the mirror of the case above, with the text on the left
					' and the image on the right.
					Case System.Windows.Forms.TextImageRelation.TextBeforeImage
						Dim totalImageWidth As Integer = imageSize.Width + textSize.Width

                        Dim fits = True

                        If textSize.Height > bounds.Height AndAlso totalImageWidth > bounds.Width Then
                            fits = False
                        End If

                        If fits = False Then
							stringRect = bounds
							imageRect = Rectangle.Empty
						Else
                            Dim StringWidth As Integer

                            If imageSize.Width > bounds.Width Then
								'If the image will not fit, then ignore the text width.
                                textSize = Grafik.MeasureString(Button.Text, Button.Font, bounds.Width - imageSize.Width, textFormat).ToSize()
                                StringWidth = bounds.Width
								Dim orig As Integer = bounds.Width
								For iWidth = orig To 0 Step -10
                                    textSize = Grafik.MeasureString(Button.Text, Button.Font, iWidth, textFormat).ToSize()
                                    If textSize.Height > bounds.Height Then Exit For
                                    StringWidth = iWidth
                                Next
                                ' The text keeps the left StringWidth pixels, and the image takes
                                ' the remainder on the right.
                                stringRect = New Rectangle(bounds.Location, New Size(StringWidth, bounds.Height))

                                Dim Po As New Point(bounds.X + stringRect.Width, bounds.Y)
                                imageRect = New Rectangle(Po, New Size(bounds.Width - stringRect.Width, bounds.Height))
                            ElseIf totalImageWidth > bounds.Width Then
                                ' The text width is bounds minus the image width, so the image
                                ' column equals the image width.
                                Dim Po As New Point(bounds.X, bounds.Y)
                                stringRect = New Rectangle(Po, New Size(bounds.Width - imageSize.Width, bounds.Height))

                                Po = New Point(bounds.X + stringRect.Width, bounds.Y)
                                imageRect = New Rectangle(Po, New Size(bounds.Width - stringRect.Width, bounds.Height))
							Else
								' The text column is its measured width plus half the spare width;
								' for bounds 100, text 40 and image 16 it is 62 wide, leaving 38
								' for the image column.
								stringRect = New Rectangle(bounds.Location, New Size(textSize.Width + (bounds.Width - totalImageWidth >> 1), bounds.Height))

								Dim Po As New Point(stringRect.X + stringRect.Width, bounds.Y)
								imageRect = New Rectangle(Po, New Size(bounds.Width - stringRect.Width, bounds.Height))
							End If

							'If there is no space for the image, then do not draw it.
							If imageRect.Height = 0 Then imageRect = Rectangle.Empty
						End If
				End Select

                ' An image is drawn only when one is present and the layout gave it space; an
                ' Empty imageRect skips it.
                If backImage IsNot Nothing AndAlso Not Rectangle.Equals(imageRect, Rectangle.Empty) Then
					' For a ColorButton, StretchImage fills the whole of bounds, in gray through
					' GrayAttributes when disabled; otherwise the button's Enabled state picks
					' color or gray drawing. Any other Button has its image drawn in color.
					Dim X As ColorButton = TryCast(Button, ColorButton)
					If X IsNot Nothing Then
						If X.StretchImage Then
							If X.Enabled Then
								Grafik.DrawImage(backImage, bounds)
							Else
								' This DrawImage overload maps the whole source image onto bounds
								' while applying GrayAttributes.
								Grafik.DrawImage(backImage, bounds, 0, 0, backImage.Width, backImage.Height, GraphicsUnit.Pixel, GrayAttributes)
							End If
						Else
							PaintImage(Grafik, imageRect, backImage, Button.ImageAlign, X.Enabled, False)
						End If
					Else
						PaintImage(Grafik, imageRect, backImage, Button.ImageAlign, True, False)
					End If
				End If

				' The shadow is drawn only when a shadow brush is given: the same text, one pixel
				' down-right or up-left, with the offset undone afterwards so the main text lands
				' over it.
				If TextBrush3D IsNot Nothing Then
					Select Case Text3D
						Case ColorButton.Text3DDirection.None
						Case ColorButton.Text3DDirection.LowerRight
							stringRect.Offset(1, 1)
							Grafik.DrawString(Button.Text, Button.Font, TextBrush3D, stringRect, textFormat)
							stringRect.Offset(-1, -1)
						Case ColorButton.Text3DDirection.UpperLeft
							stringRect.Offset(-1, -1)
							Grafik.DrawString(Button.Text, Button.Font, TextBrush3D, stringRect, textFormat)
							stringRect.Offset(1, 1)
					End Select
				End If
				' The main text uses Brush and Button.Font, the same font used for measuring, so
				' the drawn size matches the layout.
				Grafik.DrawString(Button.Text, Button.Font, Brush, stringRect, textFormat)
			End Using
		End Sub

		''' <summary>
		''' Text und Bild an bestimmten Position im DataGridView zeichnen
		''' </summary>
		''' <param name="CellStyle">Definiert Eigenschaften des Zeichnen</param>
		''' <param name="Grafik">Grafikobjekt zum Zeichnen</param>
		''' <param name="Rahmen">Definiert den Zellenbereich</param>
		''' <param name="Text">Definiert den auszugebenden Text</param>
		''' <param name="Brush">Definiert die Zeichenfarbe</param>
		''' <param name="Stil">Textanordnung festlegen</param>
		''' <param name="Bild">Bilddefinition zum anzeigen im Zellenbereich</param>
		''' <param name="Anordnung">Anordnung von Bild im Zellenbereich festlegen</param>
		''' <param name="TextBildBeziehung">Text zum Bild festlegen</param>
		''' <param name="MultiLine">Zeilenumbruch anwenden</param>
		''' <param name="HotKeyPrefix">Abkürzunsoptionen festlegen</param>
        Public Shared Sub DrawImageText(CellStyle As System.Windows.Forms.DataGridViewCellStyle, Grafik As System.Drawing.Graphics, Rahmen As System.Drawing.Rectangle, Text As String, Brush As System.Drawing.Brush, Stil As System.Drawing.ContentAlignment,
                                       Optional Bild As System.Drawing.Image = Nothing, Optional Anordnung As System.Drawing.ContentAlignment = System.Drawing.ContentAlignment.MiddleCenter, _
                                       Optional TextBildBeziehung As System.Windows.Forms.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay, Optional MultiLine As Boolean = True, _
                                       Optional HotKeyPrefix As Boolean = True, Optional UseCompatibleTextRendering As Boolean = False, Optional Text3D As ColorButton.Text3DDirection = ColorButton.Text3DDirection.None)
			' Cell variant called by ButtonProperties.Paint: the font comes from CellStyle, and
			' the text, alignment and image are passed in. It returns without drawing when
			' CellStyle is Nothing.
			If CellStyle Is Nothing Then Return

			' Uses the same 3-pixel inset as the Button overload.
			Dim bounds As Rectangle = System.Drawing.Rectangle.Inflate(Rahmen, -3, -3)

            ' Unlike the Button overload there is no fallback image; Nothing means text only.
            Dim backImage As System.Drawing.Image = Bild

			Dim imageSize As System.Drawing.Size
			Dim textSize As System.Drawing.Size

			Using textFormat = New StringFormat()
				If Not String.IsNullOrEmpty(Text) Then

					With textFormat
                        If Not MultiLine Then .FormatFlags = StringFormatFlags.NoWrap
                        ' HotKeyPrefix switches the mnemonic display, and ButtonProperties.Paint
                        ' passes its Enabled flag here. Non-empty text always gets trimming with
                        ' an ellipsis.
                        If HotKeyPrefix Then .HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Show Else .HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Hide
						.Trimming = StringTrimming.EllipsisCharacter

						Select Case Stil
							Case System.Drawing.ContentAlignment.BottomCenter
								.Alignment = StringAlignment.Center
								.LineAlignment = StringAlignment.Far
							Case System.Drawing.ContentAlignment.BottomLeft
								.Alignment = StringAlignment.Near
								.LineAlignment = StringAlignment.Far
							Case System.Drawing.ContentAlignment.BottomRight
								.Alignment = StringAlignment.Far
								.LineAlignment = StringAlignment.Far
							Case System.Drawing.ContentAlignment.MiddleCenter
								.Alignment = StringAlignment.Center
								.LineAlignment = StringAlignment.Center
							Case System.Drawing.ContentAlignment.MiddleLeft
								.Alignment = StringAlignment.Near
								.LineAlignment = StringAlignment.Center
							Case System.Drawing.ContentAlignment.MiddleRight
								.Alignment = StringAlignment.Far
								.LineAlignment = StringAlignment.Center
							Case System.Drawing.ContentAlignment.TopCenter
								.Alignment = StringAlignment.Center
								.LineAlignment = StringAlignment.Near
							Case System.Drawing.ContentAlignment.TopLeft
								.Alignment = StringAlignment.Near
								.LineAlignment = StringAlignment.Near
							Case System.Drawing.ContentAlignment.TopRight
								.Alignment = StringAlignment.Far
								.LineAlignment = StringAlignment.Near
						End Select
					End With
				End If

				If backImage IsNot Nothing Then
					imageSize = backImage.Size
				Else
					imageSize = System.Drawing.Size.Empty
				End If

                'Only return a width as we will draw single line of text
                textSize = Grafik.MeasureString(Text, CellStyle.Font, bounds.Width, textFormat).ToSize()
                'Make Size.Height have TextHeight so text does not get
                'cut off if it is too long
                If textSize.Height > bounds.Height Then textSize.Height = bounds.Height

                ' Uses the same layout as the Button overload, measured with CellStyle.Font.
                Dim imageRect As Rectangle, stringRect As Rectangle

                ' The layout is chosen by TextBildBeziehung.
                Select Case TextBildBeziehung
                    Case System.Windows.Forms.TextImageRelation.Overlay
                        stringRect = bounds
                        imageRect = bounds
                    Case System.Windows.Forms.TextImageRelation.ImageAboveText
                        Dim totalImageHeight As Integer = imageSize.Height + textSize.Height
                        If totalImageHeight > bounds.Height Then
                            Dim Po As New Point(bounds.X, bounds.Y + bounds.Height - textSize.Height)
                            stringRect = New Rectangle(Po, New Size(bounds.Width, textSize.Height))
                            imageRect = New Rectangle(bounds.Location, New Size(bounds.Width, bounds.Height - stringRect.Height))
                        Else
                            ' Half of the spare height goes to the image, because VB applies >>
                            ' after the subtraction.
                            imageRect = New Rectangle(bounds.Location, New Size(bounds.Width, imageSize.Height + (bounds.Height - totalImageHeight >> 1)))

                            Dim Po As New Point(bounds.X, bounds.Y + imageRect.Height)
                            stringRect = New Rectangle(Po, New Size(bounds.Width, bounds.Height - imageRect.Height))
                        End If

                        'If there is no space for the image, then do not draw it.
                        If imageRect.Height <= 0 Then imageRect = Rectangle.Empty
                    Case System.Windows.Forms.TextImageRelation.TextAboveImage
                        Dim totalImageHeight As Integer = imageSize.Height + textSize.Height
                        If totalImageHeight > bounds.Height Then
                            stringRect = New Rectangle(bounds.Location, New Size(bounds.Width, textSize.Height))
                            Dim Po As New Point(bounds.X, bounds.Y + textSize.Height)
                            imageRect = New Rectangle(Po, New Size(bounds.Width, bounds.Height - stringRect.Height))
                        Else
                            stringRect = New Rectangle(bounds.Location, New Size(bounds.Width, textSize.Height + (bounds.Height - totalImageHeight >> 1)))

                            Dim Po As New Point(bounds.X, bounds.Y + stringRect.Height)
                            imageRect = New Rectangle(Po, New Size(bounds.Width, bounds.Height - stringRect.Height))
                        End If

                        'If there is no space for the image, then do not draw it.
                        If imageRect.Height <= 0 Then imageRect = Rectangle.Empty
                    ' Image to the left of the text, with the same fit test and the same three
                    ' width cases as the Button overload.
                    Case System.Windows.Forms.TextImageRelation.ImageBeforeText
                        Dim totalImageWidth As Integer = imageSize.Width + textSize.Width

                        Dim fits = True

                        If textSize.Height > bounds.Height AndAlso totalImageWidth > bounds.Width Then
                            fits = False
                        End If

                        If fits = False Then
                            stringRect = bounds
                            imageRect = Rectangle.Empty
                        Else
                            Dim StringWidth As Integer

                            If imageSize.Width > bounds.Width Then
                                'If the image will not fit, then ignore the text width.
                                textSize = Grafik.MeasureString(Text, CellStyle.Font, bounds.Width - imageSize.Width, textFormat).ToSize()
                                StringWidth = bounds.Width
                                Dim orig As Integer = bounds.Width
                                ' The narrowing loop keeps the last width, in 10-pixel steps, at
                                ' which the text still fits bounds.Height.
                                For iWidth = orig To 0 Step -10
                                    textSize = Grafik.MeasureString(Text, CellStyle.Font, iWidth, textFormat).ToSize()
                                    If textSize.Height > bounds.Height Then Exit For
                                    StringWidth = iWidth
                                Next
                                Dim Po As New Point(bounds.X + bounds.Width - StringWidth, bounds.Y)
                                stringRect = New Rectangle(Po, New Size(StringWidth, bounds.Height))
                                imageRect = New Rectangle(bounds.Location, New Size(bounds.Width - stringRect.Width, bounds.Height))
                            ElseIf totalImageWidth > bounds.Width Then
                                imageRect = New Rectangle(bounds.Location, New Size(imageSize.Width, bounds.Height))

                                Dim Po As New Point(bounds.X + imageRect.Width, bounds.Y)
                                stringRect = New Rectangle(Po, New Size(bounds.Width - imageRect.Width, bounds.Height))
                            Else
                                ' The image column gets the image width plus half the spare width,
                                ' and the text gets the rest.
                                imageRect = New Rectangle(bounds.Location, New Size(imageSize.Width + (bounds.Width - totalImageWidth >> 1), bounds.Height))

                                Dim Po As New Point(bounds.X + imageRect.Width, bounds.Y)
                                stringRect = New Rectangle(Po, New Size(bounds.Width - imageRect.Width, bounds.Height))
                            End If

                            'If there is no space for the image, then do not draw it.
                            If imageRect.Height = 0 Then imageRect = Rectangle.Empty
                        End If
                    ' Text on the left and image on the right, the mirror of ImageBeforeText.
                    Case System.Windows.Forms.TextImageRelation.TextBeforeImage
                        Dim totalImageWidth As Integer = imageSize.Width + textSize.Width

                        Dim fits = True

                        If textSize.Height > bounds.Height AndAlso totalImageWidth > bounds.Width Then
                            fits = False
                        End If

                        If fits = False Then
                            stringRect = bounds
                            imageRect = Rectangle.Empty
                        Else
                            Dim StringWidth As Integer

                            If imageSize.Width > bounds.Width Then
                                'If the image will not fit, then ignore the text width.
                                textSize = Grafik.MeasureString(Text, CellStyle.Font, bounds.Width - imageSize.Width, textFormat).ToSize()
                                StringWidth = bounds.Width
                                Dim orig As Integer = bounds.Width
                                For iWidth = orig To 0 Step -10
                                    textSize = Grafik.MeasureString(Text, CellStyle.Font, iWidth, textFormat).ToSize()
                                    If textSize.Height > bounds.Height Then Exit For
                                    StringWidth = iWidth
                                Next
                                stringRect = New Rectangle(bounds.Location, New Size(StringWidth, bounds.Height))

                                Dim Po As New Point(bounds.X + stringRect.Width, bounds.Y)
                                imageRect = New Rectangle(Po, New Size(bounds.Width - stringRect.Width, bounds.Height))
                            ElseIf totalImageWidth > bounds.Width Then
                                Dim Po As New Point(bounds.X, bounds.Y)
                                stringRect = New Rectangle(Po, New Size(bounds.Width - imageSize.Width, bounds.Height))

                                Po = New Point(bounds.X + stringRect.Width, bounds.Y)
                                imageRect = New Rectangle(Po, New Size(bounds.Width - stringRect.Width, bounds.Height))
                            Else
                                stringRect = New Rectangle(bounds.Location, New Size(textSize.Width + (bounds.Width - totalImageWidth >> 1), bounds.Height))

                                Dim Po As New Point(stringRect.X + stringRect.Width, bounds.Y)
                                imageRect = New Rectangle(Po, New Size(bounds.Width - stringRect.Width, bounds.Height))
                            End If

                            'If there is no space for the image, then do not draw it.
                            If imageRect.Height = 0 Then imageRect = Rectangle.Empty
                        End If
                End Select

                ' PaintImage gets enabled True, so no gray matrix is applied here; Paint converts
                ' disabled pictures to gray before calling.
                If backImage IsNot Nothing AndAlso Not Rectangle.Equals(imageRect, Rectangle.Empty) Then
                    PaintImage(Grafik, imageRect, backImage, Anordnung, True, False)
                End If

                ' The shadow brushes are fixed: white-transparent one pixel down-right and
                ' black-transparent one pixel up-left. The offset is undone before the main text
                ' is drawn on top.
                Select Case Text3D
                    Case ColorButton.Text3DDirection.None
                    Case ColorButton.Text3DDirection.LowerRight
                        stringRect.Offset(1, 1)
                        Grafik.DrawString(Text, CellStyle.Font, Graphics.BrushWhiteTransparent, stringRect, textFormat)
                        stringRect.Offset(-1, -1)
                    Case ColorButton.Text3DDirection.UpperLeft
                        stringRect.Offset(-1, -1)
                        Grafik.DrawString(Text, CellStyle.Font, Graphics.BrushBlackTransparent, stringRect, textFormat)
                        stringRect.Offset(1, 1)
                End Select
                ' Draws the main text over the shadow with the caller's brush, which this method
                ' does not dispose.
                Grafik.DrawString(Text, CellStyle.Font, Brush, stringRect, textFormat)
            End Using
		End Sub
#End Region
	End Class
End Namespace
