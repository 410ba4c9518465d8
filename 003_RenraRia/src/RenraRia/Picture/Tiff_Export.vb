' Writes a Tiff back out as binary and updates the root IFD's metadata while doing so. Data builds
' the header and asks DataLength for the buffer size. DataLength is where tags are stamped: modify
' date, Software, Exif version, offset time and unique ID, plus, once per instance, values filled
' from maker notes and a rewritten UserComment. These tags are added before the length is measured
' and before mv_IFD.Write runs, so every call to Data or DataLength changes the IFD tree. The
' remaining methods find image and thumbnail IFDs through Child links and SubIFDs, classify the
' file, and read a JPEG's frame size.
Imports System.Runtime.CompilerServices
Imports System.Text
Imports RenraRia.Types

Namespace RenraRia.Picture

    Partial Public Class Tiff

#Region "Properties"

        ''' <summary>
        ''' This is the ByteOrder of the Tiff.
        ''' Setting this performs ZERO conversion of the data structure (IFD) but might alter decoded values in SubIFDs
        ''' if the ByteOrder specifies they should be different.
        ''' </summary>
        Public Overrides Property ByteOrder As String Implements UNI_Tiff.ByteOrder
            Get
                Return mv_ByteOrder
            End Get
            Set(ByVal Value As String)
                ' Matching ignores case. "IBM/PC" and "MAC" are stored in that form, an empty
                ' string flips the current order, and any other value leaves it unchanged.
                Select Case Value.ToUpper
                    Case "IBM/PC" : mv_ByteOrder = "IBM/PC"
                    Case "MAC" : mv_ByteOrder = "MAC"
                    Case ""
                        If mv_ByteOrder = "IBM/PC" Then
                            mv_ByteOrder = "MAC"
                        Else
                            mv_ByteOrder = "IBM/PC"
                        End If
                End Select
            End Set
        End Property

#End Region

#Region "Public Functions"

        ''' <summary>
        ''' Replaces the root IFD for this IFD.
        ''' </summary>
        ''' <param name="NewIFD">The proposed IFD to replace.</param>
        Public Sub ReplaceRootIFD(ByVal NewIFD As IFD, ByVal ByteOrder As String)
            ' The byte order is set first, and then the result of cloning NewIFD against this Tiff
            ' is stored rather than NewIFD itself.
            Me.ByteOrder = ByteOrder
            mv_IFD = NewIFD.Clone(Me, Me)
        End Sub

#End Region

#Region "Export to Data"

        ''' <summary>
        ''' Determine what type of Tiff the current Tiff is.
        ''' </summary>
        Public Function TiffType() As Type
            ' Any type other than Baseline is cached and returned as is. Baseline is re-evaluated
            ' on every call, so a Nikon file whose root later gains an Exif or EP tag is
            ' reclassified.
            If mv_Type <> Tiff.Type.Baseline Then Return mv_Type
            If mv_IDName = "Nikon" Then
                If mv_IFD.TagExists(ExifTag.Exif_IFD) Then
                    mv_Type = Tiff.Type.Exif_Tiff
                    Return mv_Type
                End If
                If mv_IFD.TagExists(ExifTag.TIFF_EPStandardID) Then
                    mv_Type = Tiff.Type.EP_Tiff
                    Return Me.mv_Type
                End If
                mv_Type = Tiff.Type.Baseline
                Return mv_Type
            Else
                mv_Type = Tiff.Type.Raw
                Return mv_Type
            End If
        End Function

        ''' <summary>
        ''' Export the data to a correctly formatted Tiff Structure.
        ''' </summary>
        Public Function Data() As Binary
            Dim o As New TiffStruct
            ' The first IFD goes at mv_TiffStart unless that exceeds 64, in which case 8, right
            ' after the header, is used; DataLength applies the same rule so the buffer size
            ' matches.
            Dim tmp As UInt32 = mv_TiffStart
            If tmp > 64 Then tmp = 8
            ' DataLength is called here for its side effects too: it adds and updates tags, so
            ' both the buffer size and the written tree include them.
            o.Resize(DataLength)
            ' Only the MAC order is written at offset 0 and applied to the buffer; for IBM/PC the
            ' bytes and order are left as the fresh TiffStruct has them.
            If mv_ByteOrder = "MAC" Then
                o.WriteSTRING(0, mv_ByteOrder)
                o.ByteOrder = mv_ByteOrder
            End If
            o.WriteSHORT(2, mv_IDNumber) 'We always save as a TIFF, never as a BigTIFF
            o.WriteLONG(4, tmp)
            mv_IFD.Write(o, tmp)
            ' Write errors are moved to this Tiff's Error list and cleared on the buffer, but the
            ' data is still returned.
            If o.Error.Count > 0 Then
                [Error].Add(o.Error) : o.Error.Clear()
            End If
            Return o.Data
        End Function

        ''' <summary>
        ''' Determine the Length the Exported Tiff Data will take.
        ''' </summary>
        <MethodImpl(MethodImplOptions.NoInlining Or MethodImplOptions.NoOptimization)>
        Public Function DataLength() As Integer
            ' Metadata is stamped only on a Tiff that is not maker notes and has at least one
            ' page.
            If IsMakerNotes = False Then
                If Pages() > 0 Then
                    Dim tmpTime As New UTCDateTime(Now)
                    Dim ifd0 As IFD = mv_IFD
                    ifd0.TagAdd(ExifTag.modifyDate, IFD.fromDate(tmpTime.DateTime))
                    ' The existing Software text is split into entries, and any entry starting
                    ' with this assembly name plus "!" is dropped. One current "name!version"
                    ' entry is then appended, so repeated exports keep a single entry for this
                    ' library.
                    If mv_IFD.TagExists(ExifTag.Software) Then
                        Dim softs As IFDTag = mv_IFD.Tag(ExifTag.Software)
                        Dim softwares As String = softs.Value.ToString.ASCIIZ
                        Dim software As New List(Of String)
                        software.AddRange(softwares.Split(New String() {""}, StringSplitOptions.RemoveEmptyEntries))
                        For i As Integer = software.Count - 1 To 0 Step -1
                            If software(i).StartsWith(My.Application.Info.AssemblyName & "!") Then
                                software.RemoveAt(i)
                            End If
                        Next
                        software.Add(My.Application.Info.AssemblyName & "!" & My.Application.Info.Version.ToString)
                        softwares = String.Join("", software)
                        softs.Value = softwares
                    Else
                        mv_IFD.TagAdd(ExifTag.Software, My.Application.Info.AssemblyName & "!" & My.Application.Info.Version.ToString)
                    End If
                    Dim exif As IFD = GetIFDByDef(IFDPos.ExifIFD)
                    If Not exif Is Nothing Then
                        exif.TagAdd(ExifTag.OffsetTime, tmpTime.UTCOffset(False))
                        exif.TagAdd(ExifTag.ExifVersion, New Byte() {48, 51, 48, 48})
                        ' An existing ImageUniqueID is kept; a new one is a GUID written as 32
                        ' uppercase hex digits without hyphens.
                        If Not exif.TagExists(ExifTag.ImageUniqueID) Then
                            exif.TagAdd(ExifTag.ImageUniqueID, Guid.NewGuid.ToString.Replace("-", "").ToUpper, TIFF_IFDType.Baseline_ASCII)
                        End If
                        exif.TagAdd(ExifTag.MetadataEditingSoftware, My.Application.Info.AssemblyName & "!" & My.Application.Info.Version.ToString)
                    End If
                    tmpTime = Nothing
                End If
            End If
            ' The Done flag makes this block run at most once per instance, even though DataLength
            ' runs on every export.
            If mv_ExifFillFromMakerNotes = True AndAlso mv_ExifFillFromMakerNotesDone = False Then
                mv_ExifFillFromMakerNotesDone = True
                Dim exif As IFD = Me.GetIFDByDef(IFDPos.ExifIFD)
                If Not exif Is Nothing Then
                    Dim tmp As IFDTag
                    tmp = exif.Tag(ExifTag.MakerNote)
                    Dim mn As MakerNotes
                    If Not tmp Is Nothing Then
                        mn = CType(tmp.Value, MakerNotes)
                        If mn IsNot Nothing Then
                            mn.FillExifData()
                        End If
                    End If
                    tmp = exif.Tag(ExifTag.UserComment)
                    If Not tmp Is Nothing Then
                        Select Case tmp.ValueType
                            Case TIFF_IFDType.Baseline_ASCII
                                Dim comment As String = CStr(tmp.Value)
                                ' A comment that begins with GLOBAL9, padded to 8 characters by
                                ' nulls or spaces, loses those 8 characters; for example,
                                ' "GLOBAL9" plus one null and then "Hi" becomes "Hi".
                                Dim fsig As String = Left(comment, 8)
                                If fsig.TrimEnd(Chr(0), Chr(32)).ToUpper = "GLOBAL9" Then
                                    comment = Mid(comment, 9)
                                End If
                                exif.TagDelete(ExifTag.UserComment)
                                If Not String.IsNullOrEmpty(comment) Then
                                    ' More UTF-8 bytes than characters means non-ASCII text, which
                                    ' is written as UTF-8 bytes. "Hi" gives 2 bytes for 2
                                    ' characters, so it is written with the default encoding
                                    ' behind "GLOBAL9" and three nulls. An empty comment leaves
                                    ' the tag deleted.
                                    If System.Text.Encoding.UTF8.GetByteCount(comment) > comment.Length Then
                                        exif.TagAdd(ExifTag.UserComment, System.Text.Encoding.UTF8.GetBytes("" & comment), TIFF_IFDType.Baseline_UNDEFINED)
                                    Else
                                        exif.TagAdd(ExifTag.UserComment, System.Text.Encoding.Default.GetBytes("GLOBAL9" & New String(Chr(0), 3) & comment), TIFF_IFDType.Baseline_UNDEFINED)
                                    End If
                                End If
                        End Select
                    End If
                End If
                exif = Nothing
            End If
            ' Same start rule as Data: with mv_TiffStart 100 and an IFD tree of 500 bytes, the
            ' result is 8 + 500 = 508.
            Dim tmp2 As UInt32 = mv_TiffStart
            If tmp2 > 64 Then tmp2 = 8
            Return Me.mv_IFD.DataLength + tmp2
        End Function

#End Region

        ''' <summary>
        ''' Returns Test.IsPicture for a non-null IFD and False for Nothing; the loop body returns
        ''' on its first pass.
        ''' </summary>
        Protected Overridable Function TestImageIFD(ByRef Test As IFD) As Boolean
            Dim tmp As IFD = Test
            Do Until tmp Is Nothing
                Return Test.IsPicture
            Loop
            Return False
        End Function

        ''' <summary>
        ''' Returns Test.IsThumbnail for a non-null IFD and False for Nothing, in the same way as
        ''' TestImageIFD.
        ''' </summary>
        Protected Overridable Function TestThumbnailIFD(ByRef Test As IFD) As Boolean
            Dim tmp As IFD = Test
            Do Until tmp Is Nothing
                Return Test.IsThumbnail
            Loop
            Return False
        End Function

        ''' <summary>
        ''' Searches the given IFD (the root when omitted), then each IFD in its SubIFDs tag, then
        ''' recursively the next IFD in the Child chain. SubIFDs of SubIFDs are tested but not
        ''' searched further.
        ''' </summary>
        Protected Overridable Function GetImageIFD(Optional ByVal IFD As IFD = Nothing) As IFD
            If IFD Is Nothing Then IFD = mv_IFD
            If IFD Is Nothing Then Return Nothing
            If TestImageIFD(IFD) Then Return IFD
            Dim tmp2 As IFDTag = IFD.Tag(ExifTag.SubIFDS)
            If Not tmp2 Is Nothing Then
                Dim tmp3 As UInteger = tmp2.Length
                ' One SubIFD is stored as a single IFD value and several as an IFD array, so the
                ' value is cast according to the tag's count.
                If tmp3 = 1 Then
                    If TestImageIFD(CType(tmp2.Value, IFD)) Then Return CType(tmp2.Value, IFD)
                ElseIf tmp3 > 1 Then
                    For i As Integer = 0 To tmp2.Length - 1
                        If TestImageIFD(CType(tmp2.Value, IFD())(i)) Then
                            Return CType(tmp2.Value, IFD())(i)
                        End If
                    Next
                End If
            End If
            If IFD.Child Is Nothing Then Return Nothing
            Return GetImageIFD(IFD.Child)
        End Function

        ''' <summary>
        ''' Same search order as GetImageIFD, using the thumbnail test.
        ''' </summary>
        Protected Overridable Function GetThumbnailIFD(Optional ByVal IFD As IFD = Nothing) As IFD
            If IFD Is Nothing Then IFD = mv_IFD
            If IFD Is Nothing Then Return Nothing
            If TestThumbnailIFD(IFD) Then Return IFD
            Dim tmp2 As IFDTag = IFD.Tag(ExifTag.SubIFDS)
            If Not tmp2 Is Nothing Then
                Dim tmp3 As UInteger = tmp2.Length
                If tmp3 = 1 Then
                    If TestThumbnailIFD(CType(tmp2.Value, IFD)) Then Return CType(tmp2.Value, IFD)
                ElseIf tmp3 > 1 Then
                    For i As Integer = 0 To tmp2.Length - 1
                        If TestThumbnailIFD(CType(tmp2.Value, IFD())(i)) Then
                            Return CType(tmp2.Value, IFD())(i)
                        End If
                    Next
                End If
            End If
            If IFD.Child Is Nothing Then Return Nothing
            Return GetThumbnailIFD(IFD.Child)
        End Function

        ''' <summary>
        ''' Scans JPEG markers in big-endian order until a start-of-frame marker and returns its
        ''' height and width. It returns Nothing for missing, short, non-JPEG or unreadable data,
        ''' since any exception in the scan is swallowed.
        ''' </summary>
        Public Shared Function GetThumbSize(Data As Binary) As Size
            Dim offset As Integer
            Do Until Data IsNot Nothing
                Return Nothing
            Loop
            ' At least 16 bytes and a leading 0xFF are required before any marker is read.
            If Data.Count < 16 Then Return Nothing
            If Data.getByte(0) <> &HFF Then Return Nothing
            Try
                With Data
                    .ByteOrder = "MAC"
                    ' offset sits on the 0xFF that starts a marker; any other byte there ends the
                    ' scan with Nothing.
                    Do While Data.getByte(offset) = &HFF
                        offset += 1
                        Select Case .getByte(offset)
                            Case &HD8 'SOI / Start of image
                                offset += 1
                                Continue Do
                            Case &HD9 'EOI / End of image
                                Exit Do
                            Case &HC0, &HC1, &HC2, &HC3, &HC5, &HC6, &HC7, &HC8, &HC9, &HCA, &HCB, &HCD, &HCE, &HCF
                                Dim tmp As New Size
                                ' Starting from the marker byte, 4 steps skip it, the 2-byte
                                ' segment length and the 1-byte precision to reach the height, and
                                ' 2 more reach the width.
                                offset += 4
                                tmp.Height = Data.getUShort(offset)
                                offset += 2
                                tmp.Width = Data.getUShort(offset)
                                Return tmp
                            Case &HC4 'DHT / Define Huffman Table marker
                            Case &HCC 'AC Coding definitions (Photoshop)?
                            Case &HD0, &HD1, &HD2, &HD3, &HD4, &HD5, &HD6, &HD7
                            Case Else
                        End Select
                        ' Every other marker is skipped by its segment length, which counts its
                        ' own 2 bytes: a marker at offset 3 with length 16 at offset 4 moves
                        ' offset to 20.
                        offset += 1
                        offset += .getUShort(offset)
                    Loop
                End With
            Catch

            End Try
            Return Nothing
        End Function

    End Class

End Namespace
