' Moves selected values from a maker-note block into the standard EXIF tags and prunes vendor
' entries. FillExifData first finds the image-level IFD above mv_Parent, moves Make and Model up
' to it, and converts X/YResolution to unsigned rationals. It then branches on the upper-cased
' mv_Make. Some branches derive SubjectDistance, LightSource, ISOSpeedRatings, ExposureProgram or
' Software from the vendor IFDs mv_IFD and mv_xIFD, while others delete vendor tags by id or by
' size and set Dirty. The method needs mv_Parent to be an IFD and mv_Make to be non-Nothing before
' it is called.
#Region " Imports "

Imports RenraRia.Types

#End Region

#If Not IxteRio_RemovePictureSupport Then
Namespace RenraRia.Picture

    Partial Public Class MakerNotes

#Region " Methods "

        ''' <summary>
        ''' Works in place and returns nothing. It changes ptr, the image IFD above ptr and the
        ''' vendor sub-IFDs, and several branches skip an addition when the target tag already
        ''' exists.
        ''' </summary>
        Public Sub FillExifData()

            ' mv_Parent is cast without a check, so a parent that is not an IFD throws here,
            ' before the Try below is reached. ptr is the IFD that holds the maker notes, and the
            ' standard tags derived later are written into it.
            Dim ptr As IFD = CType(mv_Parent, IFD)
            ' The image-level IFD is either ptr's direct parent or, when ptr sits beneath a tag,
            ' that tag's parent.
            Dim ptrImageFile As IFD = TryCast(ptr.Parent, IFD)
            Try
                If ptrImageFile Is Nothing Then
                    ' If ptr.Parent is neither an IFD nor an IFDTag, TryCast yields Nothing and
                    ' reading .Parent throws. The Catch then ends the method before any tag is
                    ' touched.
                    ptrImageFile = CType(TryCast(ptr.Parent, IFDTag).Parent, IFD)
                End If
            Catch ex As Exception
                ' Returning here means nothing is copied, converted or deleted when the image IFD
                ' cannot be found.
                Return
            End Try

            ' Fill with data from MakerNotes

            If Not ptrImageFile.TagExists(ExifTag.Make) AndAlso ptr.TagExists(ExifTag.Make) Then
                ' Make is copied only when the image IFD lacks it, and it keeps its original value
                ' type. It is then removed from ptr, so after this step the tag exists only at the
                ' image level.
                With ptr.Tag(ExifTag.Make)
                    ptrImageFile.TagAdd(ExifTag.Make, .Value, .ValueType)
                End With
                ptr.TagDelete(ExifTag.Make)
            End If
            ' Model follows the same move-up rule as Make.
            If Not ptrImageFile.TagExists(ExifTag.Model) AndAlso ptr.TagExists(ExifTag.Model) Then
                With ptr.Tag(ExifTag.Model)
                    ptrImageFile.TagAdd(ExifTag.Model, .Value, .ValueType)
                End With
                ptr.TagDelete(ExifTag.Model)
            End If

            ' Resolution tags are rewritten in place as unsigned RATIONAL. A tag that is absent,
            ' already RATIONAL, or of any value type not listed below is left as it is.
            Dim ptrTag As IFDTag = ptrImageFile.Tag(ExifTag.XResolution)
            If ptrTag IsNot Nothing AndAlso ptrTag.ValueType <> TIFF_IFDType.RATIONAL Then
                Select Case ptrTag.ValueType
                    Case TIFF_IFDType.SRATIONAL
                        ' For SRATIONAL, both parts lose their sign, so -72/-1 becomes 72/1. The
                        ' value type is switched before the new Bruch_UINT is assigned.
                        With CType(ptrTag.Value, Bruch_INT)
                            ptrTag.ValueType = TIFF_IFDType.RATIONAL
                            ptrTag.Value = New Bruch_UINT(CUInt(Math.Abs(.Numerator)), CUInt(Math.Abs(.Denominator)))
                        End With
                    Case TIFF_IFDType.SHORT, TIFF_IFDType.LONG, TIFF_IFDType.SSHORT, TIFF_IFDType.SLONG
                        ' Integer forms become a fraction over 1, so a SHORT of 300 turns into
                        ' 300/1. Math.Abs first drops the sign from the signed variants.
                        Dim xReso As UInt32 = CUInt(Math.Abs(CInt(ptrTag.Value)))
                        ptrTag.ValueType = TIFF_IFDType.RATIONAL
                        ptrTag.Value = New Bruch_UINT(xReso, 1)
                End Select
            End If
            ' YResolution goes through the same conversion as XResolution.
            ptrTag = ptrImageFile.Tag(ExifTag.YResolution)
            If ptrTag IsNot Nothing AndAlso ptrTag.ValueType <> TIFF_IFDType.RATIONAL Then
                Select Case ptrTag.ValueType
                    Case TIFF_IFDType.SRATIONAL
                        With CType(ptrTag.Value, Bruch_INT)
                            ptrTag.ValueType = TIFF_IFDType.RATIONAL
                            ptrTag.Value = New Bruch_UINT(CUInt(Math.Abs(.Numerator)), CUInt(Math.Abs(.Denominator)))
                        End With
                    Case TIFF_IFDType.SHORT, TIFF_IFDType.LONG, TIFF_IFDType.SSHORT, TIFF_IFDType.SLONG
                        Dim yReso As UInt32 = CUInt(Math.Abs(CInt(ptrTag.Value)))
                        ptrTag.ValueType = TIFF_IFDType.RATIONAL
                        ptrTag.Value = New Bruch_UINT(yReso, 1)
                End Select
            End If

            ' ToUpper makes the match on mv_Make ignore the case of the stored make. A make that
            ' matches no Case leaves the vendor tags as they are after the resolution step.
            Select Case mv_Make.ToUpper
                Case qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo("")
' This label is the target of the GoTo in the last Case, so that make reuses this whole mv_xIFD
' block.
ProcessExtendedIFD:
                    If mv_xIFD IsNot Nothing Then
                        If TypeOf mv_Parent Is IFD Then
                            ' The root's byte order is set to the maker notes' own byte order
                            ' before the extended IFD's tags are read and edited.
                            CType(mv_Parent, IFD).Root.ByteOrder = mv_ByteOrder
                        End If

                        ' SubjectDistance is derived only when ptr does not have it yet. It comes
                        ' from tag &H100C, from entry &H305 of the &H2050 sub-IFD, or from both.
                        If Not ptr.TagExists(ExifTag.SubjectDistance) Then
                            If mv_xIFD.TagExists(CType(&H100C, ExifTag)) Then
                                Dim ptrFocus As IFDTag = mv_xIFD.Tag(CType(&H100C, ExifTag))
                                Dim focusValue As Object = ptrFocus.Value
                                ' Select Case True runs the first branch whose TypeOf test holds.
                                ' A value of any other type adds nothing.
                                Select Case True
                                    Case TypeOf focusValue Is Bruch_INT
                                        With CType(focusValue, Bruch_INT)
                                            If .Numerator <> 0 Then
                                                ' The numerator is placed over 10000, so 15000 gives
                                                ' 15000/10000 = 1.5. A zero numerator is skipped, so
                                                ' no zero distance is written.
                                                Dim distanceInt As New Bruch_UINT(CUInt(.Numerator), 10000)
                                                ptr.TagAdd(ExifTag.SubjectDistance, distanceInt)
                                            End If
                                        End With
                                    Case TypeOf focusValue Is Bruch_UINT
                                        With CType(focusValue, Bruch_UINT)
                                            If .Numerator <> 0 Then
                                                Dim distanceUInt As New Bruch_UINT(.Numerator, 10000)
                                                ptr.TagAdd(ExifTag.SubjectDistance, distanceUInt)
                                            End If
                                        End With
                                End Select
                            End If
                            ' The &H2050 tag is expected to hold a nested IFD. A value that cannot
                            ' be cast to IFD leaves focusInfo as Nothing, and this source is
                            ' skipped.
                            If mv_xIFD.TagExists(CType(&H2050, ExifTag)) Then
                                Dim focusInfo As IFD = Nothing
                                Try
                                    focusInfo = CType(mv_xIFD.Tag(CType(&H2050, ExifTag)).Value, IFD)
                                Catch
                                End Try
                                If focusInfo IsNot Nothing Then
                                    Dim ptrDistance As IFDTag = focusInfo.Tag(CType(&H305, ExifTag))
                                    If ptrDistance IsNot Nothing Then
                                        Select Case True
                                            Case TypeOf ptrDistance.Value Is Bruch_INT
                                                With CType(ptrDistance.Value, Bruch_INT)
                                                    If .Numerator <> 0 Then
                                                        ' This source uses a scale of 1000 rather than
                                                        ' 10000, so a numerator of 2500 gives 2500/1000 =
                                                        ' 2.5.
                                                        ptr.TagAdd(ExifTag.SubjectDistance, New Bruch_UINT(CUInt(.Numerator), 1000))
                                                    End If
                                                End With
                                            Case TypeOf ptrDistance.Value Is Bruch_UINT
                                                With CType(ptrDistance.Value, Bruch_UINT)
                                                    If .Numerator <> 0 Then
                                                        ptr.TagAdd(ExifTag.SubjectDistance, New Bruch_UINT(.Numerator, 1000))
                                                    End If
                                                End With
                                        End Select
                                    End If
                                End If
                            End If
                        End If

                        ' From here on, the steps run whether or not SubjectDistance was derived,
                        ' starting with the removal of tag &H100 from mv_xIFD.
                        If mv_xIFD.TagExists(CType(&H100, ExifTag)) Then
                            mv_xIFD.TagDelete(CType(&H100, ExifTag))
                        End If
                        If mv_xIFD.TagExists(CType(&H1035, ExifTag)) Then
                            ' Tag &H1035 is kept, but its value is overwritten with 0. Dirty
                            ' records that the maker notes changed.
                            mv_xIFD.Tag(CType(&H1035, ExifTag)).Value = 0
                            Dirty = True
                        End If
                        If mv_xIFD.TagExists(CType(&H2020, ExifTag)) Then
                            Dim cameraSettings As IFD = Nothing
                            Try
                                ' As with &H2050, a failed cast to IFD makes the code skip the
                                ' &H2020 sub-IFD.
                                cameraSettings = CType(mv_xIFD.Tag(CType(&H2020, ExifTag)).Value, IFD)
                            Catch
                            End Try
                            If cameraSettings IsNot Nothing Then
                                Dim ptrPreview As IFDTag = cameraSettings.Tag(CType(&H100, ExifTag))
                                If ptrPreview IsNot Nothing Then
                                    ' Entry &H100 of that sub-IFD is set to 0 rather than deleted.
                                    ptrPreview.Value = 0
                                    Dirty = True
                                End If
                            End If
                        End If
                        If mv_xIFD.TagExists(CType(&H2040, ExifTag)) Then
                            Dim imageProcessing As IFD = Nothing
                            Try
                                ' The &H2040 sub-IFD is pruned of several fixed id ranges. Each
                                ' For range includes both ends, so &H101 To &H122 checks 34 ids.
                                imageProcessing = CType(mv_xIFD.Tag(CType(&H2040, ExifTag)).Value, IFD)
                            Catch
                            End Try
                            If imageProcessing IsNot Nothing Then
                                Dim tagId As UShort
                                For tagId = &H101 To &H122
                                    If imageProcessing.TagExists(CType(tagId, ExifTag)) Then
                                        imageProcessing.TagDelete(CType(tagId, ExifTag))
                                    End If
                                Next
                                ' Each id is deleted only if TagExists finds it, so absent ids in
                                ' a range are simply passed over.
                                For tagId = &H1102 To &H1106
                                    If imageProcessing.TagExists(CType(tagId, ExifTag)) Then
                                        imageProcessing.TagDelete(CType(tagId, ExifTag))
                                    End If
                                Next
                                For tagId = &H201 To &H259
                                    If imageProcessing.TagExists(CType(tagId, ExifTag)) Then
                                        imageProcessing.TagDelete(CType(tagId, ExifTag))
                                    End If
                                Next
                                For tagId = &H340 To &H351
                                    If imageProcessing.TagExists(CType(tagId, ExifTag)) Then
                                        imageProcessing.TagDelete(CType(tagId, ExifTag))
                                    End If
                                Next
                                If imageProcessing.TagExists(CType(&H611, ExifTag)) Then
                                    imageProcessing.TagDelete(CType(&H611, ExifTag))
                                End If
                                If imageProcessing.TagExists(CType(&H602, ExifTag)) Then
                                    imageProcessing.TagDelete(CType(&H620, ExifTag))
                                End If
                                If imageProcessing.TagExists(CType(tagId, ExifTag)) Then
                                    imageProcessing.TagDelete(CType(tagId, ExifTag))
                                End If
                                For tagId = &H635 To &H637
                                    If imageProcessing.TagExists(CType(tagId, ExifTag)) Then
                                        imageProcessing.TagDelete(CType(tagId, ExifTag))
                                    End If
                                Next
                                For tagId = &H63A To &H63B
                                    If imageProcessing.TagExists(CType(tagId, ExifTag)) Then
                                        imageProcessing.TagDelete(CType(tagId, ExifTag))
                                    End If
                                Next
                                For tagId = &H640 To &H654
                                    If imageProcessing.TagExists(CType(tagId, ExifTag)) Then
                                        imageProcessing.TagDelete(CType(tagId, ExifTag))
                                    End If
                                Next
                                For tagId = &H806 To &H809
                                    If imageProcessing.TagExists(CType(tagId, ExifTag)) Then
                                        imageProcessing.TagDelete(CType(tagId, ExifTag))
                                    End If
                                Next
                                For tagId = &H1103 To &H1105
                                    If imageProcessing.TagExists(CType(tagId, ExifTag)) Then
                                        imageProcessing.TagDelete(CType(tagId, ExifTag))
                                    End If
                                Next
                                ' Two single ids, &H1904 and &H1600, are also deleted when
                                ' present.
                                If imageProcessing.TagExists(CType(&H1904, ExifTag)) Then
                                    imageProcessing.TagDelete(CType(&H1904, ExifTag))
                                End If
                                If imageProcessing.TagExists(CType(&H1600, ExifTag)) Then
                                    imageProcessing.TagDelete(CType(&H1600, ExifTag))
                                End If
                                ' Dirty is set once the sub-IFD has been reached, even if none of
                                ' the listed ids were present.
                                Dirty = True
                            End If
                        End If
                    End If

                ' This branch reads unsigned arrays from mv_IFD tags &H4 and &H1 and a string from
                ' tag &H7. It turns entries at fixed indexes into standard EXIF values.
                Case qi.gdo("FŅɍ͍я")
                    If mv_IFD IsNot Nothing Then
                        Dim ptrNote As IFDTag = mv_IFD.Tag(CType(&H4, ExifTag))
                        If ptrNote IsNot Nothing Then
                            ' The cast assumes tag &H4 holds a UShort array. The length checks
                            ' below guard each indexed read against arrays that are too short.
                            Dim shotInfo As UShort() = CType(ptrNote.Value, UShort())
                            If Not ptr.TagExists(ExifTag.SubjectDistance) AndAlso shotInfo.Length > 19 Then
                                ' Raw values are hundredths, so 250 becomes 250/100 = 2.5. The two
                                ' values 6553 and 65535 are written as UInteger.MaxValue/100
                                ' instead.
                                Dim distance As UInteger = shotInfo(19)
                                Select Case distance
                                    Case 6553, 65535
                                        ptr.TagAdd(ExifTag.SubjectDistance, New Bruch_UINT(UInteger.MaxValue, 100))
                                    Case Else
                                        ptr.TagAdd(ExifTag.SubjectDistance, New Bruch_UINT(distance, 100))
                                End Select
                            End If
                            If Not ptr.TagExists(ExifTag.LightSource) AndAlso shotInfo.Length > 7 Then
                                Dim lightSource As Integer
                                ' Codes 0 and 3 pass through unchanged, 1 becomes 9, 2 becomes 10,
                                ' 4 becomes 2 and 5 becomes 4. Any other code becomes 255.
                                Select Case shotInfo(7)
                                    Case 0, 3
                                        lightSource = shotInfo(7)
                                    Case 1
                                        lightSource = 9
                                    Case 2
                                        lightSource = 10
                                    Case 4
                                        lightSource = 2
                                    Case 5
                                        lightSource = 4
                                    Case Else
                                        lightSource = 255
                                End Select
                                ptr.TagAdd(ExifTag.LightSource, lightSource)
                            End If
                            If Not ptr.TagExists(ExifTag.ISOSpeedRatings) Then
                                ' The same tag value is read again as a signed Short array for the
                                ' ISO formula, and entry 2 must be positive.
                                Dim shotInfoSigned As Short() = CType(ptrNote.Value, Short())
                                If shotInfoSigned.Length > 2 AndAlso shotInfoSigned(2) > 0 Then
                                    Try
                                        ' Computes 50 × 2^((entry2 + entry1) / 32 − 4) with
                                        ' floating-point division. For example, entry2 = 160 and
                                        ' entry1 = 0 give 2^(5 − 4) = 2, which is ISO 100. If CInt
                                        ' overflows, the Try drops the value.
                                        Dim isoSpeed As Integer = CInt(50 * Math.Pow(2, (shotInfoSigned(2) + shotInfoSigned(1)) / 32 - 4))
                                        ptr.TagAdd(ExifTag.ISOSpeedRatings, isoSpeed)
                                    Catch
                                    End Try
                                End If
                            End If
                        End If
                        If Not ptr.TagExists(ExifTag.ExposureProgram) Then
                            ' ExposureProgram comes from entry 20 of the &H1 array. When entry 20
                            ' is 0, it falls back to entry 11.
                            ptrNote = mv_IFD.Tag(CType(&H1, ExifTag))
                            If ptrNote IsNot Nothing Then
                                Dim exposureProgram As Integer
                                Dim camSettings As UShort() = CType(ptrNote.Value, UShort())
                                ' If the array has 20 or fewer entries, or entry 20 holds an
                                ' unlisted code, exposureProgram stays 0 and 0 is still added
                                ' below.
                                If camSettings.Length > 20 Then
                                    Select Case camSettings(20)
                                        Case 1
                                            exposureProgram = 2
                                        Case 3
                                            exposureProgram = 3
                                        Case 2
                                            exposureProgram = 4
                                        Case 4
                                            exposureProgram = 1
                                        Case 5
                                            exposureProgram = 0
                                        Case 0
                                            ' Entry 11 needs no length check of its own, because
                                            ' it sits inside the Length > 20 guard.
                                            Select Case camSettings(11)
                                                Case 0
                                                    exposureProgram = 2
                                                Case 1
                                                    exposureProgram = 1
                                                Case 2
                                                    exposureProgram = 8
                                                Case 3
                                                    exposureProgram = 6
                                                Case 4, 5, 6, 7
                                                    exposureProgram = 5
                                                Case 8
                                                    exposureProgram = 7
                                                Case 9
                                                    exposureProgram = 6
                                                Case Else
                                                    exposureProgram = 0
                                            End Select
                                    End Select
                                End If
                                ptr.TagAdd(ExifTag.ExposureProgram, exposureProgram)
                            End If
                        End If
                        If Not ptrImageFile.TagExists(ExifTag.Software) Then
                            ptrNote = mv_IFD.Tag(CType(&H7, ExifTag))
                            Try
                                If ptrNote IsNot Nothing Then
                                    ' Only the text before the first occurrence of the separator
                                    ' string is kept. A value that is not a string, or any other
                                    ' failure, is swallowed, and Software is then not added.
                                    ptrImageFile.TagAdd(ExifTag.Software, CStr(ptrNote.Value).Split(New String() {qi.gdo(ChrW(1))}, StringSplitOptions.None)(0))
                                End If
                            Catch
                            End Try
                        End If
                        ' Tag &H4001 is removed only when its length exceeds 1024. Tags &H4002 and
                        ' &H4005 are removed whenever they are present.
                        If mv_IFD.TagExists(CType(&H4001, ExifTag)) AndAlso mv_IFD.Tag(&H4001).Length > 1024 Then
                            mv_IFD.TagDelete(CType(&H4001, ExifTag))
                        End If
                        If mv_IFD.TagExists(CType(&H4002, ExifTag)) Then
                            mv_IFD.TagDelete(CType(&H4002, ExifTag))
                        End If
                        If mv_IFD.TagExists(CType(&H4005, ExifTag)) Then
                            mv_IFD.TagDelete(CType(&H4005, ExifTag))
                        End If
                    End If

                Case qi.gdo("KōɈ͍я"), qi.gdo(""), qi.gdo("")
                    ' The version byte chooses how ISO is decoded. It is byte 7 of mv_ID when
                    ' mv_ID exists, and 2 otherwise.
                    Dim version As Byte = 0
                    If mv_ID IsNot Nothing Then
                        version = mv_ID.getByte(7)
                    Else
                        version = 2
                    End If
                    If mv_IFD IsNot Nothing Then
                        ' ISO is derived only when ptr lacks it. The deletions of &H11 and &HE10
                        ' that follow sit inside this same check, so they are skipped when ISO
                        ' already exists.
                        If Not ptr.TagExists(ExifTag.ISOSpeedRatings) Then
                            Dim isoValue As Integer = 0
                            Select Case version
                                Case 1
                                    Dim ptrIso As IFDTag = mv_IFD.Tag(CType(&H6, ExifTag))
                                    If ptrIso IsNot Nothing Then
                                        ' Version 1 maps codes 0, 2, 4 and 5 to ISO 80, 160, 320
                                        ' and 100. A value above 49 is taken as the ISO itself,
                                        ' and anything else leaves 0, which is not written.
                                        Select Case CInt(ptrIso.Value)
                                            Case 0
                                                isoValue = 80
                                            Case 2
                                                isoValue = 160
                                            Case 4
                                                isoValue = 320
                                            Case 5
                                                isoValue = 100
                                            Case Is > 49
                                                isoValue = CInt(ptrIso.Value)
                                        End Select
                                    End If
                                Case 2
                                    Try
                                        ' Version 2 reads entry 1 of the Short array in tag &H2. A
                                        ' missing tag, a wrong type or an array that is too short
                                        ' is caught and leaves isoValue at 0.
                                        isoValue = CType(mv_IFD.Tag(CType(&H2, ExifTag)).Value, Short())(1)
                                    Catch
                                    End Try
                            End Select
                            If isoValue > 0 Then
                                ptr.TagAdd(ExifTag.ISOSpeedRatings, isoValue)
                            End If
                            If mv_IFD.TagExists(CType(&H11, ExifTag)) Then
                                mv_IFD.TagDelete(CType(&H11, ExifTag))
                                Dirty = True
                            End If
                            If mv_IFD.TagExists(CType(&HE10, ExifTag)) Then
                                mv_IFD.TagDelete(CType(&HE10, ExifTag))
                                Dirty = True
                            End If
                        End If
                    Else
                        ' When mv_IFD is absent, the work moves to mv_xIFD. errorCount keeps the
                        ' current size of Debug.Root, or -1 when there is no root.
                        Dim errorCount As Integer = -1
                        If Debug.Root IsNot Nothing Then
                            errorCount = Debug.Root.Count()
                        End If
                        If mv_xIFD IsNot Nothing Then
                            Dim isoExtended As Integer = 0
                            Try
                                Dim ptrIsoExtended As IFDTag = mv_xIFD.Tag(CType(&H2, ExifTag))
                                If ptrIsoExtended IsNot Nothing Then
                                    ' This reads the same entry 1 of tag &H2 as version 2 does.
                                    ' Any failure is caught, and then no ISO is added.
                                    isoExtended = CType(ptrIsoExtended.Value, Short())(1)
                                End If
                            Catch
                            End Try
                            If isoExtended > 0 Then
                                ptr.TagAdd(ExifTag.ISOSpeedRatings, isoExtended)
                            End If
                            ' Each listed id is deleted only if it is present, and Dirty is set
                            ' for each removal.
                            If mv_xIFD.TagExists(CType(&H10, ExifTag)) Then
                                mv_xIFD.TagDelete(CType(&H10, ExifTag))
                                Dirty = True
                            End If
                            If mv_xIFD.TagExists(CType(&H14, ExifTag)) Then
                                mv_xIFD.TagDelete(CType(&H14, ExifTag))
                                Dirty = True
                            End If
                            If mv_xIFD.TagExists(CType(&H21, ExifTag)) Then
                                mv_xIFD.TagDelete(CType(&H21, ExifTag))
                                Dirty = True
                            End If
                            If mv_xIFD.TagExists(CType(&H8C, ExifTag)) Then
                                mv_xIFD.TagDelete(CType(&H8C, ExifTag))
                                Dirty = True
                            End If
                            If mv_xIFD.TagExists(CType(&H96, ExifTag)) Then
                                mv_xIFD.TagDelete(CType(&H96, ExifTag))
                                Dirty = True
                            End If
                            If mv_xIFD.TagExists(CType(&HBC, ExifTag)) Then
                                mv_xIFD.TagDelete(CType(&HBC, ExifTag))
                                Dirty = True
                            End If
                            If mv_xIFD.TagExists(CType(&HBD, ExifTag)) Then
                                mv_xIFD.TagDelete(CType(&HBD, ExifTag))
                                Dirty = True
                            End If
                            If mv_xIFD.TagExists(CType(&H11, ExifTag)) Then
                                mv_xIFD.TagDelete(CType(&H11, ExifTag))
                                Dirty = True
                            End If
                            If mv_xIFD.TagExists(CType(&HE10, ExifTag)) Then
                                mv_xIFD.TagDelete(CType(&HE10, ExifTag))
                                Dirty = True
                            End If
                        End If
                        If errorCount > -1 Then
                            ' Debug.Root is resized back to the count saved before the mv_xIFD
                            ' work, so entries added during that work do not remain.
                            Debug.Root.Resize(errorCount)
                        End If
                    End If

                Case qi.gdo(""), qi.gdo(""), qi.gdo(""), qi.gdo("")
                    ' Four fixed ids are deleted from mv_xIFD without a TagExists check first, and
                    ' Dirty is set in every case.
                    If mv_xIFD IsNot Nothing Then
                        mv_xIFD.TagDelete(CType(&H2, ExifTag))
                        mv_xIFD.TagDelete(CType(&H3, ExifTag))
                        mv_xIFD.TagDelete(CType(&H4, ExifTag))
                        mv_xIFD.TagDelete(CType(&H405, ExifTag))
                        Dirty = True
                    End If

                Case qi.gdo("WŌɌ͘"), qi.gdo("Vŋɍ͛С")
                    ' mv_bIFD gates this branch, but the tags are read from mv_IFD. Tag &H10 is
                    ' dropped when its length exceeds 15360 and tag &H20 when it exceeds 20480,
                    ' and Dirty is set only when a deletion happens.
                    If mv_bIFD Then
                        Dim ptrBlock As IFDTag = mv_IFD.Tag(CType(&H10, ExifTag))
                        If ptrBlock IsNot Nothing AndAlso ptrBlock.Length > 15360 Then
                            mv_IFD.TagDelete(CType(&H10, ExifTag))
                            Dirty = True
                        End If
                        ptrBlock = mv_IFD.Tag(CType(&H20, ExifTag))
                        If ptrBlock IsNot Nothing AndAlso ptrBlock.Length > 20480 Then
                            mv_IFD.TagDelete(CType(&H20, ExifTag))
                            Dirty = True
                        End If
                    End If

                Case qi.gdo("")
                    If mv_xIFD IsNot Nothing Then
                        ' Tag &H280 is deleted without an existence check, and Dirty is set
                        ' whether or not the tag was there.
                        mv_xIFD.TagDelete(CType(&H280, ExifTag))
                        Dirty = True
                    End If

                Case qi.gdo("")
                    If mv_xIFD IsNot Nothing Then
                        Dim isDirty As Boolean = False
                        With mv_xIFD
                            ' Tags(VariantType.Short) supplies the tag ids as a UShort array,
                            ' which is walked by index while tags are deleted.
                            Dim tagIds As UShort() = CType(.Tags(VariantType.Short), UShort())
                            For i As Integer = 0 To tagIds.GetUpperBound(0)
                                Select Case tagIds(i)
                                    ' Ids 53 and 69 and every id above 320 are deleted, so 321
                                    ' goes but 320 stays. isDirty makes sure Dirty is set only
                                    ' once, on the first deletion.
                                    Case 53, 69, Is > 320
                                        .TagDelete(CType(tagIds(i), ExifTag))
                                        If Not isDirty Then
                                            Dirty = True
                                            isDirty = True
                                        End If
                                End Select
                            Next
                        End With
                    End If

                Case qi.gdo("")
                    If mv_IFD IsNot Nothing Then
                        ' These deletions act on the child of mv_IFD, not on mv_IFD itself, and
                        ' Dirty is set whether or not the ids were there.
                        With mv_IFD.Child
                            .TagDelete(CType(&HAE, ExifTag))
                            .TagDelete(CType(&HB1, ExifTag))
                            Dirty = True
                        End With
                    End If

                Case qi.gdo("")
                    If mv_IFD IsNot Nothing Then
                        With mv_IFD
                            ' Ids &H19 and &H1A are removed directly from mv_IFD, and Dirty is set
                            ' even if they were absent.
                            .TagDelete(CType(&H19, ExifTag))
                            .TagDelete(CType(&H1A, ExifTag))
                            Dirty = True
                        End With
                    End If

                Case qi.gdo("Hōɍ͍љ")
                    If mv_xIFD IsNot Nothing Then
                        ' Control jumps to ProcessExtendedIFD in the first Case, so this make gets
                        ' the same SubjectDistance derivation and pruning. Without mv_xIFD,
                        ' nothing happens for this make.
                        GoTo ProcessExtendedIFD
                    End If

            End Select

        End Sub

#End Region

    End Class

End Namespace
#End If
