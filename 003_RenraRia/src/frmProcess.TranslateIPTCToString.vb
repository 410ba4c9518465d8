Imports RenraRia.Localization
Imports RenraRia.Types

Partial Public Class frmProcess
    Inherits Form
    Implements ILocalizationResource

    ''' <summary>
    ''' Keeps only the characters of value that also occur in allowedChars, in their original order
    ''' and with repeats. Binary compares each character ordinally. Text lowercases both sides for
    ''' the test but appends the original character. For example, value "aB3b" with allowedChars
    ''' "ab" gives "ab" under Binary and "aBb" under Text. A null or empty value gives "".
    ''' allowedChars must not be Nothing, because Contains is called on it.
    ''' </summary>
    Private Function FilterChars(value As String, allowedChars As String, Optional Compare As CompareMethod = CompareMethod.Binary) As String
        If String.IsNullOrEmpty(value) Then Return ""
        Dim sb As New System.Text.StringBuilder

        Select Case Compare
            Case CompareMethod.Binary
                For i As Integer = 0 To value.Length - 1
                    Dim character As String = value.Substring(i, 1)
                    If allowedChars.Contains(character) Then sb.Append(character)
                Next
            Case CompareMethod.Text
                Dim act As String = allowedChars.ToLower
                For i As Integer = 0 To value.Length - 1
                    If act.Contains(value.Substring(i, 1).ToLower) Then sb.Append(value.Substring(i, 1))
                Next
        End Select

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Turns text into a Bruch_UINT, or Nothing when the text contains "!" or when any conversion
    ''' inside the Try throws. Text without "/" goes through CUInt, which rounds a fractional number
    ''' and fails on negative or non-numeric text. Text with "/" is split on "." and needs a numeric
    ''' second piece; a text without "." fails on parts(1) and ends as Nothing.
    ''' </summary>
    Private Function ParseFraction(value As String) As Bruch_UINT
        If value.Contains("!") Then Return Nothing

        Try
            If value.Contains("/") Then
                Dim parts() As String = value.Split("."c)
                If IsNumeric(parts(1)) Then
                    Dim den As UInteger = CUInt(parts(1))
                    ' The third argument is 10 to the power of the digit count of den, so a second
                    ' piece "25" gives 100 and "5" gives 10. Leading zeros are lost in the CUInt
                    ' step, so "05" also gives 10.
                    Return New Bruch_UINT(CUInt(parts(0)), den, CUInt(10 ^ den.ToString.Length))
                Else
                    Return Nothing
                End If
            Else
                Return New Bruch_UINT(CUInt(value))
            End If
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Resolves Tag case-insensitively to an IPTCApplicationTag name, fetches every entry of that
    ''' tag in the application record and converts them by tag group. The parse runs outside any
    ''' Try, so an unknown name makes Enum.Parse throw to the caller. The result is a String, a
    ''' String array, Nothing when the tag is absent or Index is past the end, or "" after an error
    ''' has been raised.
    ''' </summary>
    Public Function TranslateIPTC2String(IptcData As IPTC, Tag As String, Optional ByVal Index As Integer = -1) As Object
        ' Static, so one value lives across calls on the same instance; it is only read, as the
        ' source argument of every Error.Raise below.
        Static source As String = ""
        Dim appTag As IPTCApplicationTag = [Enum].Parse(GetType(IPTCApplicationTag), Tag, True)

        ' CByte requires the enum value of the tag to fit 0..255; a larger value throws here.
        Dim entries() As IPTCTag = IptcData.Tag(IPTCRecord.Application, CByte(appTag))
        If entries.Length = 0 Then Return Nothing

        Select Case appTag
            Case IPTCApplicationTag.ByLine, IPTCApplicationTag.ByLineTitle
                Try
                    ' One string per stored repetition: Binary values are decoded with
                    ' getASCIIZ(0, 0), and anything else goes through CStr.
                    Dim s(entries.GetUpperBound(0)) As String
                    For i As Integer = 0 To s.GetUpperBound(0)
                        Dim o As Object = entries(i).Value
                        If TypeOf o Is Binary Then
                            s(i) = DirectCast(o, Binary).getASCIIZ(0, 0)
                        Else
                            s(i) = CStr(o)
                        End If
                    Next

                    ' A negative Index joins all repetitions with ";", so two entries "A" and "B"
                    ' give "A;B". An Index within range picks one entry, and an Index at or past
                    ' the count falls through to Nothing.
                    Select Case Index
                        Case Is < 0
                            Return Join(s, ";")
                        Case Is < s.Length
                            Return s(Index)
                    End Select
                    Return Nothing
                Catch
                    ' A conversion failure in any entry is reported with the data-translation
                    ' resource and the tag name; the caller then gets "" instead of Nothing.
                    [Error].Raise(&H80040001, _Resources(ResourceIndex.ErrorDataTranslation), source, Tag)
                    Return ""
                End Try
            Case IPTCApplicationTag.ObjectName, IPTCApplicationTag.ContentLocationCode, IPTCApplicationTag.ContentLocationName, IPTCApplicationTag.SpecialInstructions, IPTCApplicationTag.OriginatingProgram,
                 IPTCApplicationTag.ProgramVersion, IPTCApplicationTag.City, IPTCApplicationTag.SubLocation, IPTCApplicationTag.ProvinceState, IPTCApplicationTag.CountryPrimaryLocationCode,
                 IPTCApplicationTag.CountryPrimaryLocationName, IPTCApplicationTag.OriginalTransmissionReference, IPTCApplicationTag.Headline, IPTCApplicationTag.Credit, IPTCApplicationTag.Source,
                 IPTCApplicationTag.CopyrightNotice, IPTCApplicationTag.Contact, IPTCApplicationTag.CaptionAbstract, IPTCApplicationTag.WriterEditor
                ' Only the first repetition is used for these single-value tags; Index is ignored
                ' and further repetitions are dropped.
                Try
                    If TypeOf entries(0).Value Is Binary Then
                        Return DirectCast(entries(0).Value, Binary).getASCIIZ(0, 0)
                    Else
                        Return CStr(entries(0).Value)
                    End If
                Catch
                    [Error].Raise(&H80040001, _Resources(ResourceIndex.ErrorDataTranslation), source, Tag)
                    Return ""
                End Try
            Case IPTCApplicationTag.Category, IPTCApplicationTag.SupplementalCategories, IPTCApplicationTag.Keywords
                Try
                    Dim s(entries.GetUpperBound(0)) As String
                    For i As Integer = 0 To s.GetUpperBound(0)
                        Dim o As Object = entries(i).Value
                        If TypeOf o Is Binary Then
                            s(i) = DirectCast(o, Binary).getASCIIZ(0, 0)
                        Else
                            s(i) = CStr(o)
                        End If
                    Next

                    ' Unlike the by-line group, a negative Index returns the String array itself,
                    ' so callers asking for these list tags must handle an array result.
                    Select Case Index
                        Case Is < 0
                            Return s
                        Case Is < s.Length
                            Return s(Index)
                    End Select
                    Return Nothing
                Catch
                    [Error].Raise(&H80040001, _Resources(ResourceIndex.ErrorDataTranslation), source, Tag)
                    Return ""
                End Try
            Case IPTCApplicationTag.ReleaseDate, IPTCApplicationTag.ExpirationDate, IPTCApplicationTag.ReferenceDate,
                 IPTCApplicationTag.DateCreated, IPTCApplicationTag.DigitalCreationDate
                ' Dates are returned as stored, without parsing or reformatting.
                Try
                    If TypeOf entries(0).Value Is Binary Then
                        Return DirectCast(entries(0).Value, Binary).getASCIIZ(0, 0)
                    Else
                        Return CStr(entries(0).Value)
                    End If
                Catch
                    [Error].Raise(&H80040001, _Resources(ResourceIndex.ErrorDataTranslation), source, Tag)
                    Return ""
                End Try
            Case IPTCApplicationTag.ReleaseTime, IPTCApplicationTag.ExpirationTime, IPTCApplicationTag.TimeCreated, IPTCApplicationTag.DigitalCreationTime
                Try
                    If TypeOf entries(0).Value Is Binary Then
                        Return DirectCast(entries(0).Value, Binary).getASCIIZ(0, 0)
                    Else
                        ' Non-binary time values must be UTCDateTime instances; any other type
                        ' makes CType throw and ends in the translation error.
                        Return CType(entries(0).Value, UTCDateTime).ToString
                    End If
                Catch
                    [Error].Raise(&H80040001, _Resources(ResourceIndex.ErrorDataTranslation), source, Tag)
                    Return ""
                End Try
            Case IPTCApplicationTag.Urgency, IPTCApplicationTag.SubjectReference, IPTCApplicationTag.ReferenceNumber
                Try
                    If TypeOf entries(0).Value Is Binary Then
                        Return DirectCast(entries(0).Value, Binary).getASCIIZ(0, 0)
                    Else
                        Return CStr(entries(0).Value)
                    End If
                Catch
                    [Error].Raise(&H80040001, _Resources(ResourceIndex.ErrorDataTranslation), source, Tag)
                    Return ""
                End Try
            ' These cases have empty bodies, so control leaves the Select and reaches the
            ' not-supported error below, the same as for tags not listed at all.
            Case IPTCApplicationTag.EditState
            Case IPTCApplicationTag.EditorialUpdate
            Case IPTCApplicationTag.FixtureIdentifier
            Case IPTCApplicationTag.ActionAdvised
            Case IPTCApplicationTag.ReferenceService
            Case IPTCApplicationTag.ObjectCycle
        End Select

        [Error].Raise(&H80040004, _Resources(ResourceIndex.ErrorFieldNotSupported), source, Tag)
        Return ""
    End Function
End Class
