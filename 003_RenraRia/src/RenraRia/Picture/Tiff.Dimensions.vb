Option Explicit On

Imports RenraRia.Picture
Imports ZLibNet
Namespace RenraRia.Picture
<DebuggerDisplay("Tiff({mv_IDName}): ID={mv_IDNumber}, ByteOrder={mv_ByteOrder}, Pages={Pages}")> _
Partial Public Class Tiff
	Inherits TiffContainer
	Implements MetaPicture
	Implements UNI_Tiff

#Region "Properties"

#Region "Exif Properties"
	''' <summary>Get the width of the image before rotation</summary>
	Public Function RawWidth() As Integer
		' The source of the width depends on mv_IDName. One ID reads the SensorWidth tag, another
		' reads ImageWidth from the main IFD, and every other ID returns 0.
		Select Case mv_IDName
			Case qi.gdo("QŃɖ")
				Try
					' CUShort throws when the tag is missing or its value does not fit. That
					' exception is caught and gives 0.
					Return CUShort(mv_IFD.Tag(ExifTag.SensorWidth).Value)
				Catch ex As Exception
					Return 0
				End Try
			Case qi.gdo("Nōɒ")
				With mv_IFD
					Return .Tag(ExifTag.ImageWidth).Value
				End With
			Case Else
				Return 0
		End Select
	End Function

	''' <summary>Get the height of the image</summary>
	Public Overrides Function Height() As Integer Implements MetaPicture.Height
		Dim li_Height As Integer
		Dim lo_Ex As Exception
		Dim lo_Tag As IFDTag
		' Each identity has its own lookup route. A branch either returns directly or sets
		' li_Height for the end of the method. Branches that cannot find a value jump to Reaj, the
		' generic route at Case Else.
		Select Case mv_IDName
			Case qi.gdo("@Őȳ")
				Dim lo_ExifIFD As IFD = TryCast(mv_IFD, IFD)
				If lo_ExifIFD Is Nothing Then Return 0
				Try
					' The lookups are tried in order, each one only when the one before throws.
					' First RelatedImageLength from the Interop IFD. Then the fourth element
					' (index 3) of the maker notes' AFInfo array. Then ImageLength of the main
					' IFD. If all fail, the height is 0.
					li_Height = CType(CType(mv_IFD.Tag(ExifTag.ExifIFD).Value, IFD).Tag(ExifTag.InteropIFD).Value, IFD).Tag(ExifTag.RelatedImageLength).Value
				Catch ex As Exception
					Try
						li_Height = CType(CType(CType(mv_IFD.Tag(ExifTag.ExifIFD).Value, IFD).Tag(ExifTag.MakerNote).Value, MakerNotes).IFD.Tag(ExifTag.AFInfo).Value, UShort())(3)
					Catch exi As Exception
						Try
							li_Height = mv_IFD.Tag(ExifTag.ImageLength).Value
						Catch Inner As Exception
							li_Height = 0
						End Try
					End Try
				End Try
			Case qi.gdo("GŌɆ"), qi.gdo("NŇɇ")
				Dim lo_ExifIFD As IFD = TryCast(mv_IFD, IFD)
				If lo_ExifIFD Is Nothing Then Return 0
				Try
					lo_Tag = mv_IFD.Tag(&H14A)
					' A tag of length one holds a single IFD. Any other length is read as an IFD
					' array, and its first entry is used.
					If lo_Tag.Length <> 1 Then li_Height = CType(lo_Tag.Value, IFD())(0).Tag(ExifTag.ImageLength).Value Else li_Height = CType(lo_Tag.Value, IFD).Tag(ExifTag.ImageLength).Value
				Catch ex As Exception
					li_Height = 0
				End Try
			Case qi.gdo("MŇɇ"), qi.gdo("MŐɖ")
				Dim lo_ExifIFD As IFD = TryCast(mv_IFD, IFD)
				If lo_ExifIFD Is Nothing Then Return 0
				Try
					' This branch reads the second entry (index 1) of the IFD array, not the
					' first.
					li_Height = CType(mv_IFD.Tag(&H14A).Value, IFD())(1).Tag(ExifTag.ImageLength).Value
				Catch ex As Exception
					li_Height = 0
				End Try
			Case qi.gdo("FŐɇ")
				Dim lo_ExifIFD As IFD = TryCast(mv_IFD, IFD)
				If lo_ExifIFD Is Nothing Then Return 0
				Try
					li_Height = CType(mv_IFD.Tag(&H14A).Value, IFD).Tag(ExifTag.ImageLength).Value
				Catch ex As Exception
					li_Height = 0
				End Try
			Case qi.gdo("PŐȳ"), qi.gdo("BŐɖ")
				Dim lo_ExifIFD As IFD = TryCast(mv_IFD, IFD)
				If lo_ExifIFD Is Nothing Then Return 0
				Dim lo_Tag2 As IFDTag = mv_IFD.Tag(&H14A)
				If lo_Tag2 Is Nothing Then Return 0
				Dim li_TagLen As UInteger = lo_Tag2.Length
				Dim llo_Val As IFD

				' A length of 0 returns 0 before any IFD is read. Any length above one uses the
				' first IFD of the array.
				Select Case li_TagLen
					Case 1 : llo_Val = lo_Tag2.Value
					Case Is > 1 : llo_Val = CType(lo_Tag2.Value, IFD())(0)
					Case Else : Return 0
				End Select

				Try
					' An empty sub-IFD sends the lookup to the generic route instead of returning
					' 0.
					If llo_Val.Count = 0 Then GoTo Reaj
					li_Height = llo_Val.Tag(ExifTag.ImageLength).Value
				Catch
					Return 0
				End Try
			Case qi.gdo("Hņɂ")
				Dim lo_ExifIFD As IFD = TryCast(mv_IFD, IFD)
				If lo_ExifIFD Is Nothing Then Return 0
				Dim lo_Tag2 As IFDTag = mv_IFD.Tag(&H14A)
				If lo_Tag2 Is Nothing Then Return 0
				Dim li_TagLen As UInteger = lo_Tag2.Length
				Dim llo_Val As IFD

				Select Case li_TagLen
					Case 1 : llo_Val = lo_Tag2.Value
					Case Is > 1 : llo_Val = CType(lo_Tag2.Value, IFD())(0)
					Case Else : Return 0
				End Select

				Try
					li_Height = llo_Val.Tag(ExifTag.ImageLength).Value
				Catch
					' When the sub-IFD has no readable ImageLength, the height of the thumbnail is
					' used if a thumbnail exists. Otherwise the result is 0.
					If mv_IFD.ThumbNailExists Then Return GetThumbSize(mv_IFD.ThumbNail).Height Else Return 0
				End Try
			Case qi.gdo("QŃɖ")
				Select Case mv_IDNumber
					Case 85
						Try
							' The height is the bottom sensor border minus the top one, for
							' example 2000 − 16 = 1984. Only mv_IDNumber 85 takes this path; any
							' other number goes to the generic route.
							Return CUShort(mv_IFD.Tag(ExifTag.SensorBottomBorder).Value) - CUShort(mv_IFD.Tag(ExifTag.SensorTopBorder).Value)
						Catch ex As Exception
							Return 0
						End Try
					Case Else
						GoTo Reaj
				End Select
			Case qi.gdo("PŐɖ")
				Dim lo_ExifIFD As IFD = TryCast(mv_IFD, IFD)
				If lo_ExifIFD Is Nothing Then Return 0
				Try
					lo_Tag = mv_IFD.Tag(&H14A)
					li_Height = CType(lo_Tag.Value, IFD())(1).Tag(ExifTag.ImageLength).Value
				Catch ex As Exception
					li_Height = 0
				End Try
			Case qi.gdo("Eńɇ")
				Try
					' The first IFD under the SubIFD tag supplies ImageLength. The Finally block
					' runs after the return value has been read.
					Dim lo_DataTag As IFDTag = mv_IFD.Tag(ExifTag.SubIFD)
					If lo_DataTag IsNot Nothing Then
						Dim lo_SubIFD As IFD
						Select Case lo_DataTag.Length
							' A SubIFD tag of length zero skips straight to the SEFData bytes.
							Case 0 : GoTo ReadSEF
							Case 1 : lo_SubIFD = lo_DataTag.Value
							Case Else : lo_SubIFD = CType(lo_DataTag.Value, IFD())(0)
						End Select
						Try
							Return lo_SubIFD.Tag(ExifTag.ImageLength).Value
						Finally
							lo_DataTag = Nothing
							lo_SubIFD = Nothing
						End Try
					End If
ReadSEF:
					lo_DataTag = mv_IFD.Tag(ExifTag.SEFData)
					' Without a SEFData tag, and on any exception in this branch, the generic
					' route is used.
					If lo_DataTag Is Nothing Then GoTo Reaj
					Dim lay_Data() As Byte = lo_DataTag.Value
					Try
						li_Height = CInt(lay_Data(84)) << 8 Or lay_Data(85) - (CInt(lay_Data(96)) << 8 Or lay_Data(97)) - (CInt(lay_Data(100)) << 8 Or lay_Data(101))
					Finally
						lay_Data = Nothing
					End Try
				Catch
					GoTo Reaj
				End Try
			Case qi.gdo("0ńɓ")
				' For this ID, the reported height follows Orientation. Under a 90 or 270 degree
				' rotation the stored width becomes the visible height, so width tags are read.
				' Normal and 180 degree orientations read ImageLength.
				Select Case Orientation
					Case TiffOrientation.Rotate90, TiffOrientation.Rotate270
						If mv_IFD.TagExists(ExifTag.SubIFD) Then
							Dim lo_ValTag As IFDTag = mv_IFD.Tag(ExifTag.SubIFD)
							Dim lo_Tag2 As IFD = Nothing
							Select Case lo_ValTag.Length
								Case 1
									lo_Tag2 = lo_ValTag.Value
									If lo_Tag2.TagExists(ExifTag.ImageWidth) = False Then Exit Select
									Try
										Return lo_Tag2.Tag(ExifTag.ImageWidth).Value
									Catch
										Exit Select
									End Try
								Case Else
									If lo_ValTag.Length <= 0 Then Exit Select
									Dim li_Width2 As Integer = 0
									Dim li_ImageWidth As Integer = 0
									' With several sub-IFDs, the largest ImageWidth among them
									' wins, and unreadable entries are skipped. For example,
									' widths 160, 6000 and 1616 give 6000. If no entry yields a
									' value above 0, the main IFD is used.
									For llp_Ptr As Integer = 0 To CInt(lo_ValTag.Length) - 1
										Try
											li_ImageWidth = CType(lo_ValTag.Value, IFD())(llp_Ptr).Tag(ExifTag.ImageWidth).Value
											If li_ImageWidth > li_Width2 Then li_Width2 = li_ImageWidth
										Catch ex As Exception : End Try
									Next llp_Ptr
									If li_Width2 > 0 Then Return li_Width2
							End Select
						End If
						Try
							' The last fallback is the main IFD's own ImageWidth, or 0 if reading
							' it throws.
							Return mv_IFD.Tag(ExifTag.ImageWidth).Value
						Catch Inner As Exception
							Return 0
						End Try
					Case TiffOrientation.Normal, TiffOrientation.Rotate180
						If mv_IFD.TagExists(ExifTag.SubIFD) Then
							Dim lo_ValTag As IFDTag = mv_IFD.Tag(ExifTag.SubIFD)
							Dim lo_Tag2 As IFD = Nothing
							Select Case lo_ValTag.Length
								Case 1
									lo_Tag2 = lo_ValTag.Value
									If lo_Tag2.TagExists(ExifTag.ImageLength) = False Then Exit Select
									Try
										Return lo_Tag2.Tag(ExifTag.ImageLength).Value
									Catch
										Exit Select
									End Try
								Case Else
									If lo_ValTag.Length <= 0 Then Exit Select
									Dim li_Height2 As Integer = 0
									Dim li_ImageHeight As Integer = 0
									' This is the same maximum search as for widths above, applied
									' to ImageLength.
									For llp_Ptr As Integer = 0 To CInt(lo_ValTag.Length) - 1
										Try
											li_ImageHeight = CType(lo_ValTag.Value, IFD())(llp_Ptr).Tag(ExifTag.ImageLength).Value
											If li_ImageHeight > li_Height2 Then li_Height2 = li_ImageHeight
										Catch ex As Exception : End Try
									Next llp_Ptr
									If li_Height2 > 0 Then Return li_Height2
							End Select
						End If
						Try
							Return mv_IFD.Tag(ExifTag.ImageLength).Value
						Catch Inner As Exception
							Return 0
						End Try
					' Mirrored orientations and any unlisted orientation give 0.
					Case TiffOrientation.MirrorHorizontal, TiffOrientation.MirrorVertical, TiffOrientation.MirrorHorizontalRotate270, TiffOrientation.MirrorHorizontalRotate90
						Return 0
					Case Else
						Return 0
				End Select
			Case qi.gdo("GŁɓ")
				Try
					' This reads the second entry of the IFD array; any failure falls back to the
					' generic route.
					Dim lo_SubIFD As IFD = CType(mv_IFD.Tag(&H14A).Value, IFD())(1)
					Return lo_SubIFD.Tag(ExifTag.ImageLength).Value
				Catch
					GoTo Reaj
				End Try
			Case qi.gdo("")
				Try
					' This is the same lookup as the previous case, second array entry with the
					' generic route on failure.
					Dim lo_SubIFD As IFD = CType(mv_IFD.Tag(&H14A).Value, IFD())(1)
					Return lo_SubIFD.Tag(ExifTag.ImageLength).Value
				Catch
					GoTo Reaj
				End Try
			Case Else
Reaj:
				' The generic route returns 0 when there is no main IFD, for any TiffType other
				' than those listed, and on any exception. EP_Tiff reads the image IFD that
				' GetImageIFD(Nothing) returns.
				Dim lo_ExifIFD As IFD = TryCast(mv_IFD, IFD)
				If lo_ExifIFD Is Nothing Then Return 0
				Try
					Select Case TiffType()
						Case Type.Baseline, Type.Exif_Tiff, Type.Raw
							lo_Tag = mv_IFD.Tag(ExifTag.ImageLength)
							If lo_Tag Is Nothing Then
								' If ImageLength is missing and Compression is 6, the thumbnail
								' bytes are parsed as a JPEG and its height is returned. Otherwise
								' the result is 0.
								If mv_IFD.TagExists(ExifTag.Compression) Then
									Select Case CInt(mv_IFD.Tag(ExifTag.Compression).Value)
										Case 6
											Return JPEG.JPEGSizeFromByteArray(mv_IFD.ThumbNail.toArray).Height
									End Select
								End If
								Return 0
							End If
							Return lo_Tag.Value
						Case Type.EP_Tiff
							Return GetImageIFD(Nothing).Tag(ExifTag.ImageLength).Value
						Case Else
							Return 0
					End Select
				Catch
					Return 0
				End Try
		End Select

		' Only branches that set li_Height without returning reach this line.
		Return li_Height
	End Function

	''' <summary>Get the height of the image before rotation</summary>
	Public Function RawHeight() As Integer
		' This mirrors RawWidth, reading SensorHeight or ImageLength instead of the width tags.
		Select Case mv_IDName
			Case qi.gdo("QŃɖ")
				Try
					Return CUShort(mv_IFD.Tag(ExifTag.SensorHeight).Value)
				Catch ex As Exception
					Return 0
				End Try
			Case qi.gdo("Nōɒ")
				With mv_IFD
					Return .Tag(ExifTag.ImageLength).Value
				End With
			Case Else
				Return 0
		End Select
	End Function

	''' <summary>Return this object as an Exif image</summary>
	Public Function ExifObject() As Tiff
		' The same instance is returned, not a new object.
		Return Me
	End Function

	''' <summary>
	''' The UNI_Tiff implementation also hands back this same instance.
	''' </summary>
	Private Function UNI_Tiff_ExifObject() As UNI_Tiff Implements UNI_Tiff.ExifObject
		Return Me
	End Function
#End Region 'Exif Properties

    ''' <summary>
    ''' ExifCreate makes sure the chain main IFD, then Exif IFD, then Interop IFD exists. It adds
    ''' only the pieces and default tags that are missing and leaves existing values untouched. It
    ''' always returns True and sets Dirty, even when nothing was added.
    ''' </summary>
    Public Overrides Function ExifCreate() As Boolean
        Dim lo_Ex As IFD = mv_IFD
        If lo_Ex Is Nothing Then
            ' A newly created main IFD is numbered page 0.
            mv_IFD = New IFD(Me, Me, qi.gdo(""))
            mv_IFD.PageNr = 0
        End If

        If Not mv_IFD.TagExists(ExifTag.ExifIFD) Then mv_IFD.TagAdd(ExifTag.ExifIFD, New IFD(qi.gdo("")), TIFF_IFDType.Auto)
        Dim lo_ExifIFD As IFD = CType(mv_IFD.Tag(ExifTag.ExifIFD).Value, IFD)
        ' The default ExifVersion is written only when the tag is absent.
        If Not lo_ExifIFD.TagExists(ExifTag.ExifVersion) Then lo_ExifIFD.TagAdd(ExifTag.ExifVersion, New Byte(3) {48, 51, 48, 48}, TIFF_IFDType.Auto)
        Dim lo_InteropTag As IFDTag
        If lo_ExifIFD.TagExists(ExifTag.InteropIFD) Then
            lo_InteropTag = lo_ExifIFD.Tag(ExifTag.InteropIFD)
        Else
            ' TagAdd returns the tag it added, so both paths leave lo_InteropTag holding the
            ' Interop tag.
            lo_InteropTag = lo_ExifIFD.TagAdd(ExifTag.InteropIFD, New IFD(qi.gdo("")), TIFF_IFDType.Auto)
        End If
        With CType(lo_InteropTag.Value, IFD)
            ' InteropIndex and InteropVersion get defaults only when they are absent.
            If Not .TagExists(ExifTag.InteropIndex) Then .TagAdd(ExifTag.InteropIndex, qi.gdo("QĻȹ"), TIFF_IFDType.Auto)
            If Not .TagExists(ExifTag.InteropVersion) Then .TagAdd(ExifTag.InteropVersion, New Byte(3) {48, 49, 48, 48}, TIFF_IFDType.Auto)
        End With
        Dirty = True
        lo_ExifIFD = Nothing
        lo_InteropTag = Nothing
        Return True
    End Function

    ''' <summary>Check whether the GPS information in the returned IFD and create one if not yet there</summary>
    Public Function GPSCreate() As Boolean
        ' This creates a missing main IFD the same way ExifCreate does.
        Dim lo_Ex = mv_IFD
        If lo_Ex Is Nothing Then
            mv_IFD = New IFD(Me, Me, qi.gdo(""))
            mv_IFD.PageNr = 0
        End If

        ' A GPS IFD holding a GPSVersionID tag is added only when GPSExists reports none. The
        ' method returns True and marks Dirty in every case.
        If Not GPSExists() Then
            With CType(mv_IFD.TagAdd(ExifTag.GPSInfo, New IFD(qi.gdo("")), TIFF_IFDType.Auto).Value, IFD)
                .TagAdd(GPSTag.GPSVersionID, New Byte(3) {2, 4, &H0, &H0}, TIFF_IFDType.Auto)
            End With
        End If
        Dirty = True
        Return True
    End Function
#End Region

    ''' <summary>Import all the tags from tiff Source in the current Tiff while leaving objects in memory (ColorProfile, Thumbnail etc.) in memory</summary>
    ''' <remarks>This method should be called asynchronously to prevent GUI lockup</remarks>
    Public Sub ImportLazyTags(Source As Tiff)
        ' ImportLazyTags merges tags from Source's first page and Exif IFD into this object. A tag
        ' is copied only when its tag number is not already present here, so existing values
        ' always win. Each copied tag is a Clone of the Source tag.
        If Source Is Nothing Then Return
        Dim lo_Tag As IFDTag
        Dim lo_IFD, lo_IFD2 As IFD

        Try
            ' _Intern stays True during the copy. The Finally block resets it, including after the
            ' early Exit Sub or an exception.
            _Intern = True
            lo_IFD = Page(0)
            lo_IFD2 = Source.Page(0)
            Dim lay_Tags() As IFDTag = lo_IFD2.Tags(VariantType.Object)
            For llp_Ptr As Integer = 0 To lay_Tags.GetUpperBound(0)
                Dim lo_Tag2 As IFDTag = lay_Tags(llp_Ptr)
                If lo_IFD.TagExists(lo_Tag2.Tag) = False Then lo_IFD.TagAdd(CType(lo_Tag2.Clone, IFDTag))
            Next llp_Ptr
            lo_IFD = Nothing

            lo_IFD2 = Source.GetIFDByDef(IFDPos.ExifIFD)
            lo_IFD = GetIFDByDef(IFDPos.ExifIFD)
            ' If Source has no Exif IFD, the import stops after the first page. This object gets
            ' an Exif IFD from ExifCreate only when Source has Exif tags to copy.
            If lo_IFD2 Is Nothing Then Exit Sub
            If lo_IFD Is Nothing Then ExifCreate()

            ' The lookup is repeated because ExifCreate may have just created the IFD.
            lo_IFD = GetIFDByDef(IFDPos.ExifIFD)
            Dim lay_Tags2() As IFDTag = lo_IFD2.Tags(VariantType.Object)  'Copy Exif tags
            For llp_Ptr As Integer = 0 To lay_Tags2.GetUpperBound(0)
                lo_Tag = lay_Tags2(llp_Ptr)
                If lo_IFD.TagExists(lo_Tag.Tag) = False Then lo_IFD.TagAdd(CType(lo_Tag.Clone, IFDTag))
            Next llp_Ptr
            lo_IFD = Nothing

        Finally
            _Intern = False
        End Try
    End Sub
End Class
End Namespace
