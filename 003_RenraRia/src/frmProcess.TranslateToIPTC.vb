Imports IxteRio.BaseFunctions
Imports RenraRia.Picture
Imports RenraRia.Picture.Tiff.Exif
Imports RenraRia.Utilities.Misc

Partial Public Class frmProcess
    Inherits System.Windows.Forms.Form
    Implements RenraRia.Localization.ILocalizationResource

#Region "Translate Strings <-> IPTC"

    ''' <summary>
    ''' Writes one value into the Application record of IptcData and returns True on success. Tag
    ''' may be the tag name (matched case-insensitively), the enum itself, a Byte or an Integer; any
    ''' other type raises the invalid-transfer-type error and returns False. A null value, an empty
    ''' string or a zero-length array deletes the tag instead. The field then decides how Value is
    ''' stored: list fields replace their entries, text fields go through CStr, date, time and
    ''' number fields pass through unconverted, and subject references are checked by ValidateSubRef
    ''' first.
    ''' </summary>
    Public Function TranslateString2IPTC(ByVal IptcData As IPTC, ByVal Tag As Object, ByVal Value As Object) As Boolean
        ' Static: the name is computed on the first call and kept for later calls; it is used only
        ' as the procedure argument of the errors raised here.
        Static procname As String = qi.gdo("TranslateString2IPTC")

        If Tag Is Nothing Then Return False

        Dim strSubject As String = qi.gdo(String.Empty)
        Dim IptcAppTag As IPTCApplicationTag
        If TypeOf Tag Is String Then
            strSubject = CStr(Tag)
            If String.IsNullOrEmpty(strSubject) Then Return False
            Try
                ' Enum.Parse with ignoreCase True accepts any casing of a member name; a name that
                ' matches no member throws, and that is reported as an unsupported field.
                IptcAppTag = DirectCast([Enum].Parse(GetType(IPTCApplicationTag), strSubject, True), IPTCApplicationTag)
            Catch
                [Error].Raise(vbObjectError + 4, _Resources(ResourceIndex.ErrorFieldNotSupported), procname, strSubject)
                Return False
            End Try
        ElseIf TypeOf Tag Is IPTCApplicationTag OrElse TypeOf Tag Is Byte Then
            ' Unboxing a boxed Byte into the enum succeeds only when the enum's underlying type is
            ' Byte, which the CByte conversion of the Integer case also relies on.
            IptcAppTag = DirectCast(Tag, IPTCApplicationTag)
        ElseIf TypeOf Tag Is Integer Then
            ' CByte range-checks the value: an Integer outside 0 to 255 throws OverflowException,
            ' and this method has no Try around it.
            IptcAppTag = CType(CByte(Tag), IPTCApplicationTag)
        Else
            [Error].Raise(vbObjectError + 8, _Resources(ResourceIndex.ErrorInvalidTransferType), procname, TypeName(Tag))
            Return False
        End If
        ' Empty input means removal: the method returns whatever TagDelete returns and writes
        ' nothing.
        If Value Is Nothing Then
            Return IptcData.TagDelete(IPTCRecord.Application, IptcAppTag)
        ElseIf TypeOf Value Is String() Then
            If DirectCast(Value, String()).Length = 0 Then
                Return IptcData.TagDelete(IPTCRecord.Application, IptcAppTag)
            End If
        Else
            ' For a string, Len gives its character count, so an empty string also deletes the
            ' tag.
            If Len(Value) = 0 Then Return IptcData.TagDelete(IPTCRecord.Application, IptcAppTag)
        End If
        Select Case IptcAppTag
            ' By-line fields can repeat. A string is split on both ';' and ',', so "A; B,C"
            ' becomes the three entries "A", "B" and "C" after trimming.
            Case IPTCApplicationTag.ByLine,
                 IPTCApplicationTag.ByLineTitle
                Try
                    If TypeOf Value Is String Then
                        Dim Strings() As String = CStr(Value).Split({";"c, ","c})
                        Dim str As String
                        ' Existing entries are deleted before the loop so that the new list
                        ' replaces the old one instead of being appended to it.
                        IptcData.TagDelete(IPTCRecord.Application, IptcAppTag)
                        For i As Integer = 0 To Strings.GetUpperBound(0)
                            str = Trim(Strings(i))
                            If Not String.IsNullOrWhiteSpace(str) Then
                                IptcData.TagAdd(IPTCRecord.Application, IptcAppTag, str)
                            Else
                                ' An empty piece, such as the one between the two semicolons of
                                ' "A;;B", is still stored as an empty entry, and an empty-value
                                ' error naming the field is raised for it.
                                IptcData.TagAdd(IPTCRecord.Application, IptcAppTag, str)
                                If IptcAppTag = IPTCApplicationTag.ByLine Then
                                    [Error].Raise(vbObjectError + 6, _Resources(ResourceIndex.ByLineEmptyValue), procname, Tag)
                                ElseIf IptcAppTag = IPTCApplicationTag.ByLineTitle Then
                                    [Error].Raise(vbObjectError + 6, _Resources(ResourceIndex.BylineTitleEmptyValue), procname, Tag)
                                End If
                            End If
                        Next
                        Return True
                    ElseIf TypeOf Value Is String() Then
                        ' An array is stored item by item without trimming; blank items get the
                        ' same empty-entry handling as in the string path.
                        Dim Strings() As String = DirectCast(Value, String())
                        IptcData.TagDelete(IPTCRecord.Application, IptcAppTag)
                        Dim str As String
                        Dim iLen As Integer = Strings.GetUpperBound(0)
                        For i As Integer = 0 To iLen
                            str = Strings(i)
                            If Not String.IsNullOrWhiteSpace(str) Then
                                IptcData.TagAdd(IPTCRecord.Application, IptcAppTag, str)
                            Else
                                IptcData.TagAdd(IPTCRecord.Application, IptcAppTag, str)
                                If IptcAppTag = IPTCApplicationTag.ByLine Then
                                    [Error].Raise(vbObjectError + 6, _Resources(ResourceIndex.ByLineEmptyValue), procname, Tag)
                                ElseIf IptcAppTag = IPTCApplicationTag.ByLineTitle Then
                                    [Error].Raise(vbObjectError + 6, _Resources(ResourceIndex.BylineTitleEmptyValue), procname, Tag)
                                End If
                            End If
                        Next
                        Return True
                    Else
                        ' Values that are neither String nor String() cannot be turned into
                        ' by-line entries.
                        [Error].Raise(vbObjectError + 7, _Resources(ResourceIndex.ErrorDataTypIncompatibleToField), procname, Tag)
                        Return False
                    End If
                Catch
                    [Error].Raise(vbObjectError + 1, _Resources(ResourceIndex.ErrorDataTranslation), procname, Tag)
                    Return False
                End Try
            ' Single-text fields: Value goes through CStr, so a String() value fails the
            ' conversion and ends in the translation error with False.
            Case IPTCApplicationTag.ObjectName, IPTCApplicationTag.SpecialInstructions,
             IPTCApplicationTag.OriginatingProgram, IPTCApplicationTag.ProgramVersion,
             IPTCApplicationTag.City, IPTCApplicationTag.SubLocation, IPTCApplicationTag.ProvinceState,
             IPTCApplicationTag.ContentLocationCode, IPTCApplicationTag.ContentLocationName,
             IPTCApplicationTag.CountryPrimaryLocationCode, IPTCApplicationTag.CountryPrimaryLocationName,
             IPTCApplicationTag.OriginalTransmissionReference,
             IPTCApplicationTag.Headline, IPTCApplicationTag.Credit, IPTCApplicationTag.Source,
             IPTCApplicationTag.CopyrightNotice, IPTCApplicationTag.Contact, IPTCApplicationTag.CaptionAbstract,
             IPTCApplicationTag.WriterEditor
                Try
                    IptcData.TagAdd(IPTCRecord.Application, IptcAppTag, CStr(Value))
                    Return True
                Catch
                    [Error].Raise(vbObjectError + 1, _Resources(ResourceIndex.ErrorDataTranslation), procname, Tag)
                    Return False
                End Try
            ' Category, supplemental categories and keywords are lists: the old entries are
            ' deleted and each non-blank piece is added.
            Case IPTCApplicationTag.Category, IPTCApplicationTag.SupplementalCategories, IPTCApplicationTag.Keywords
                Try
                    Dim Strings() As String

                    If TypeOf Value Is String Then
                        If CStr(Value).Contains(qi.gdo(":")) Then
                            Strings = CStr(Value).Split({";"c}, StringSplitOptions.RemoveEmptyEntries)
                        ElseIf CStr(Value).Contains(qi.gdo("-")) Then
                            Strings = CStr(Value).Split({","c}, StringSplitOptions.RemoveEmptyEntries)
                        ElseIf CStr(Value).Contains(qi.gdo("")) Then
                            Strings = CStr(Value).Split({qi.gdo("")}, StringSplitOptions.RemoveEmptyEntries)
                        ElseIf CStr(Value).Contains(qi.gdo(vbVerticalTab)) Then
                            Strings = CStr(Value).Split({ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
                        ElseIf CStr(Value).Contains(qi.gdo(vbFormFeed)) Then
                            Strings = CStr(Value).Split({ControlChars.Cr}, StringSplitOptions.RemoveEmptyEntries)
                        Else
                            Strings = New String() {CStr(Value)}
                        End If
                        IptcData.TagDelete(IPTCRecord.Application, IptcAppTag)
                        If Strings IsNot Nothing AndAlso Strings.Length >= 1 Then
                            ' Whitespace-only pieces are skipped, and the kept pieces are trimmed
                            ' before they are stored.
                            For i As Integer = 0 To Strings.GetUpperBound(0)
                                If Not String.IsNullOrWhiteSpace(Strings(i)) Then IptcData.TagAdd(IPTCRecord.Application, IptcAppTag, Trim(Strings(i)))
                            Next
                        End If
                        Return True
                    ElseIf TypeOf Value Is String() Then
                        Strings = DirectCast(Value, String())
                        IptcData.TagDelete(IPTCRecord.Application, IptcAppTag)
                        Dim iLen As Integer = Strings.GetUpperBound(0)
                        For i As Integer = 0 To iLen
                            ' Blank array items are skipped but, unlike in the string path, the
                            ' kept items are stored untrimmed.
                            If Not String.IsNullOrWhiteSpace(Strings(i)) Then IptcData.TagAdd(IPTCRecord.Application, IptcAppTag, Strings(i))
                        Next
                        Return True
                    Else
                        [Error].Raise(vbObjectError + 7, _Resources(ResourceIndex.ErrorDataTypIncompatibleToField), procname, Tag)
                        Return False
                    End If
                Catch
                    [Error].Raise(vbObjectError + 1, _Resources(ResourceIndex.ErrorDataTranslation), procname, Tag)
                    Return True
                End Try
            ' Date, time and number fields pass Value on unchanged; TagAdd does any conversion,
            ' and a failure there becomes the translation error with False.
            Case IPTCApplicationTag.DigitalCreationDate,
                IPTCApplicationTag.ReleaseDate, IPTCApplicationTag.ExpirationDate,
                IPTCApplicationTag.DateCreated, IPTCApplicationTag.ReferenceDate
                Try
                    IptcData.TagAdd(IPTCRecord.Application, IptcAppTag, Value)
                    Return True
                Catch
                    [Error].Raise(vbObjectError + 1, _Resources(ResourceIndex.ErrorDataTranslation), procname, Tag)
                    Return False
                End Try
            Case IPTCApplicationTag.DigitalCreationTime, IPTCApplicationTag.ReleaseTime,
                IPTCApplicationTag.TimeCreated, IPTCApplicationTag.ExpirationTime
                Try
                    IptcData.TagAdd(IPTCRecord.Application, IptcAppTag, Value)
                    Return True
                Catch
                    [Error].Raise(vbObjectError + 1, _Resources(ResourceIndex.ErrorDataTranslation), procname, Tag)
                    Return False
                End Try
            Case IPTCApplicationTag.ReferenceNumber, IPTCApplicationTag.Urgency
                Try
                    IptcData.TagAdd(IPTCRecord.Application, IptcAppTag, Value)
                    Return True
                Catch
                    [Error].Raise(vbObjectError + 1, _Resources(ResourceIndex.ErrorDataTranslation), procname, Tag)
                    Return False
                End Try
            ' Subject references are normalized by ValidateSubRef, which throws on values it
            ' rejects; the outer Catch reports the tag together with the value.
            Case IPTCApplicationTag.SubjectReference
                Try
                    If TypeOf Value Is String Then
                        IptcData.TagAdd(IPTCRecord.Application, IptcAppTag, ValidateSubRef(CStr(Value)))
                        Return True
                    ElseIf TypeOf Value Is String() Then
                        ' Each array item is validated and added on its own: a rejected item
                        ' raises an error naming that item, and the loop goes on with the next
                        ' one.
                        Dim idx As Integer = 0
                        For Each str As String In DirectCast(Value, String())
                            Try
                                IptcData.TagAdd(IPTCRecord.Application, IptcAppTag, ValidateSubRef(str))
                            Catch
                                [Error].Raise(vbObjectError + 1, _Resources(ResourceIndex.ErrorDataTranslation), procname, Tag.ToString & qi.gdo("8ġ") & str)
                            End Try
                            idx += 1
                        Next
                        ' idx counts items tried, not items stored, and an empty array already
                        ' left through TagDelete above, so this returns True whenever the loop
                        ' ran.
                        If idx > 0 Then
                            Return True
                        Else
                            Return False
                        End If
                    ElseIf IsNumeric(Value) Then
                        ' A numeric value is converted with CInt, which rounds, then formatted and
                        ' validated like a string.
                        IptcData.TagAdd(IPTCRecord.Application, IptcAppTag, ValidateSubRef(CInt(Value).ToString(qi.gdo(""))))
                        Return True
                    Else
                        Return False
                    End If
                Catch
                    [Error].Raise(vbObjectError + 1, _Resources(ResourceIndex.ErrorDataTranslation), procname, Tag.ToString & qi.gdo("8ġ") & Value.ToString)
                    Return False
                End Try
            ' Any other tag cannot be written through this method: the error is raised and
            ' execution falls through to Return False.
            Case Else : [Error].Raise(vbObjectError + 4, _Resources(ResourceIndex.ErrorFieldNotSupported), procname, Tag)
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Normalizes one subject reference and returns it, throwing ApplicationException with a
    ''' localized message when the value is rejected. A bare eight-digit number gets a fixed prefix.
    ''' A segmented value needs a first segment of 1 to 32 characters and a numeric second segment
    ''' of exactly 8 characters. Its later segments are trimmed and cut to 64 characters, and it
    ''' keeps at most five segments before they are joined again.
    ''' </summary>
    Private Function ValidateSubRef(ByVal ref As String) As String
        Dim Segments() As String

        ' Select Case True runs the first Case whose condition holds. The empty test comes first
        ' so that Contains is never called on Nothing.
        Select Case True
            Case String.IsNullOrEmpty(ref)
                Throw New ApplicationException(_Resources(ResourceIndex.SubRefValueNotValidEmpty))
            Case IsNumeric(ref) AndAlso ref.Length = 8
                Return qi.gdo("LŔɗ́л") & ref
            Case ref.Contains(qi.gdo(";"))
                Segments = ref.Split(":"c)
                Segments(0) = Segments(0).Trim
                ' When the first segment is itself an eight-digit code, the prefix is joined to
                ' the whole ref and the result is split again, so all segments are recomputed from
                ' the prefixed text.
                If IsNumeric(Segments(0)) AndAlso Segments(0).Length = 8 Then
                    Dim prefixed As String = qi.gdo("LŔɗ́л") & ref
                    Segments = prefixed.Split(":"c)
                End If

                ' The first segment must be 1 to 32 characters long.
                If Segments(0).Length < 1 OrElse Segments(0).Length > 32 Then
                    Throw New ApplicationException(_Resources(ResourceIndex.SubRefIPRLengthInvalid))
                End If

                Segments(1) = Segments(1).Trim
                ' The second segment is trimmed first, so surrounding spaces do not count toward
                ' its required 8 numeric characters.
                If Segments(1).Length <> 8 Then Throw New ApplicationException(_Resources(ResourceIndex.SubRefWrongDataLengthCode))
                If Not IsNumeric(Segments(1)) Then Throw New ApplicationException(_Resources(ResourceIndex.SubRefCodeNotNumeric))

                ' Segments from the third on are trimmed and cut to 64 characters; they are
                ' shortened rather than rejected.
                For n As Integer = 2 To Segments.GetUpperBound(0)
                    Segments(n) = Segments(n).Trim
                    If Segments(n).Length > 64 Then Segments(n) = Segments(n).Substring(0, 64)
                Next

                ' ReDim Preserve with upper bound 4 keeps indices 0 to 4, so a value with seven
                ' segments loses its last two.
                If Segments.Length > 5 Then ReDim Preserve Segments(4)

                Return String.Join(qi.gdo(";"), Segments)
            Case Else
                Throw New ApplicationException(_Resources(ResourceIndex.SubRefNoValidValue))
        End Select
    End Function

    ''' <summary>
    ''' Parses a fixed-position timestamp laid out as YYYY?MM?DD?hh?mm?ss. It reads the year at 0,
    ''' month at 5, day at 8, hour at 11, minute at 14 and second at 17, and it never checks the
    ''' separator characters. A string shorter than 10 characters, or one that makes Substring, CInt
    ''' or the DateTime constructor throw, returns Nothing, which for DateTime is DateTime.MinValue.
    ''' A 10-character date-only string therefore passes the length test but still returns Nothing.
    ''' strDateTime must not be Nothing, since Length is read outside the Try.
    ''' </summary>
    Protected Shared Function ValidateDateTime(ByVal strDateTime As String) As DateTime
        Dim dtmParsed As DateTime
        If strDateTime.Length < 10 Then Return Nothing
        Try
            dtmParsed = New DateTime(CInt(strDateTime.Substring(0, 4)), CInt(strDateTime.Substring(5, 2)),
                                     CInt(strDateTime.Substring(8, 2)), CInt(strDateTime.Substring(11, 2)),
                                     CInt(strDateTime.Substring(14, 2)), CInt(strDateTime.Substring(17, 2)))
            Return dtmParsed
        Catch eX As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Carries one field across in the direction the transfer names. To Exif, the IPTC field at
    ''' IPTCArrayPos is rendered as a string and written to the Exif tag. To IPTC, the Exif tag at
    ''' ExifArrayPos is rendered and written through TranslateString2IPTC. Any other direction does
    ''' nothing, and the Boolean result of TranslateString2IPTC is discarded.
    ''' </summary>
    Private Sub TagProc(ByVal IptcData As IPTC, ByVal pic As Tiff, ByVal tfProcess As Batch.Transfer)
        Select Case tfProcess.Direction
            Case Batch.Direction.ToExif
                TranslateString2Exif(pic, tfProcess.EXIF, TranslateIPTC2String(IptcData, tfProcess.IPTC, tfProcess.IPTCArrayPos))
            Case Batch.Direction.ToIPTC
                TranslateString2IPTC(IptcData, tfProcess.IPTC, TranslateExif2String(pic, tfProcess.EXIF, tfProcess.ExifArrayPos))
            Case Else
        End Select
    End Sub

#End Region

End Class
