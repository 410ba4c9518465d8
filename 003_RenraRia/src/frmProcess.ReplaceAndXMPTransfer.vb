Imports RenraRia.Picture
Imports RenraRia.Picture.XMP

Partial Public Class frmProcess
    Inherits Form
    Implements RenraRia.Localization.ILocalizationResource

#Region "IPTC"
    ''' <summary>
    '''     Replaces an EXIF or IPTC value using the search/replace settings of a ValueReplace object.
    ''' </summary>
    ''' <param name="iptcSource">IPTC data object.</param>
    ''' <param name="exifSource">EXIF metadata object.</param>
    ''' <param name="valueReplace">ValueReplace object with the search values and the replace value.</param>
    ''' <param name="fileName">Text passed on to ReplaceTagVars.</param>
    Private Sub Iptc_ReplaceValue(ByVal iptcSource As IPTC, ByVal exifSource As Tiff, ByVal valueReplace As Batch.ValueReplace, ByVal fileName As String)
        ' Only the branch that matches valueReplace.MetaType runs. exifData and iptcData hold the
        ' source just long enough to test it for Nothing before it is read.
        Dim exifData As Tiff
        Dim iptcData As IPTC
        Select Case valueReplace.MetaType
            Case Batch.MetaType.EXIF
                exifData = exifSource
                ' With no EXIF object there is nothing to read or write, so the call ends and no
                ' field changes.
                If exifData Is Nothing Then Return

                ' Get metadata value.
                Dim tagValue As Object = TranslateExif2String(exifSource, valueReplace.Variable, -1)
                Dim replaceValue As String = valueReplace.ReplaceValue
                ' The replacement goes through ReplaceTagVars only when it contains "$", so plain
                ' replacement text is used exactly as typed. This branch passes the IPTC data
                ' along to ReplaceTagVars; the IPTC branch below passes Nothing in its place.
                If replaceValue IsNot Nothing AndAlso replaceValue.Contains("$") Then replaceValue = ReplaceTagVars(replaceValue, exifSource, iptcSource, fileName)
                ' A replacement that expands to exactly this marker string cancels the write for
                ' this field.
                If replaceValue = "&ĨȤ" Then Return

                ' Select Case True runs the first case whose condition holds, so the current
                ' value's runtime type picks the path: Nothing, String or DateTime. A value of any
                ' other type writes nothing.
                Select Case True
                    ' The search list counts as empty when it is Nothing, has no entries, or holds
                    ' a single null or empty entry. An empty replacement also leaves the missing
                    ' field unset.
                    Case tagValue Is Nothing
                        ' No value yet: set it only when no search text is given.
                        If valueReplace.SearchValue Is Nothing OrElse valueReplace.SearchValue.Length = 0 OrElse (valueReplace.SearchValue.Length = 1 AndAlso String.IsNullOrEmpty(valueReplace.SearchValue(0))) Then
                            If replaceValue IsNot Nothing AndAlso replaceValue.Length > 0 Then
                                TranslateString2Exif(exifSource, valueReplace.Variable, replaceValue)
                            End If
                        End If

                    Case TypeOf tagValue Is String
                        ' Each search entry is applied to the result of the entries before it, so
                        ' later entries see text that earlier ones have already replaced.
                        If valueReplace.SearchValue IsNot Nothing AndAlso valueReplace.SearchValue.Length > 0 Then
                            Dim newValue As String = tagValue.ToString()
                            For n As Integer = 0 To valueReplace.SearchValue.Length - 1
                                Dim searchText As String = valueReplace.SearchValue(n)
                                ' An entry with this two-character prefix and two-character suffix
                                ' searches for its inner text anywhere. The inner text is
                                ' Substring(2, Length - 4), so an entry of 4 characters or fewer
                                ' has no inner text and is skipped.
                                If searchText.StartsWith("(ģ") AndAlso searchText.EndsWith(" ī") Then
                                    ' Text contained anywhere.
                                    If searchText.Length > 4 Then
                                        ' InStr with CompareMethod.Text tests for the inner text
                                        ' without regard to case. Replace then swaps occurrences
                                        ' of it for the replacement.
                                        If InStr(newValue, searchText.Substring(2, searchText.Length - 4), CompareMethod.Text) > 0 Then
                                            newValue = Replace(newValue, searchText.Substring(2, searchText.Length - 4), replaceValue)
                                        End If
                                    End If
                                ElseIf searchText.StartsWith("(ģ") AndAlso searchText.EndsWith("#") Then
                                    ' Text at the end.
                                    If searchText.Length > 3 Then
                                        ' An end entry has the two-character prefix and a
                                        ' one-character "#" suffix, so the searched text is
                                        ' Substring(2, Length - 3). Keeping the first
                                        ' newValue.Length - (entry length - 3) characters cuts off
                                        ' that text before the replacement is appended. Example:
                                        ' an entry of length 7 searches 4 characters, so
                                        ' "photo_raw" with "_raw" keeps 9 - 4 = 5 characters,
                                        ' "photo", and then adds the replacement.
                                        If newValue.EndsWith(searchText.Substring(2, searchText.Length - 3), StringComparison.CurrentCulture) Then
                                            newValue = newValue.Substring(0, newValue.Length - searchText.ToString().Length + 3) & replaceValue
                                        End If
                                    End If
                                ElseIf searchText.EndsWith(" ī") AndAlso searchText.StartsWith("#") Then
                                    ' Text at the start.
                                    If searchText.Length > 3 Then
                                        ' A start entry has a one-character "#" prefix and the
                                        ' two-character suffix, so the searched text is
                                        ' Substring(1, Length - 3). Substring(entry length - 3)
                                        ' keeps what follows it. Example: a 7-character entry
                                        ' searches "IMG_", so "IMG_12" becomes the replacement
                                        ' followed by "12".
                                        If newValue.StartsWith(searchText.Substring(1, searchText.Length - 3), StringComparison.CurrentCulture) Then
                                            newValue = replaceValue & newValue.Substring(searchText.ToString().Length - 3)
                                        End If
                                    End If
                                ElseIf StrComp(newValue, searchText.ToString(), CompareMethod.Text) = 0 Then
                                    ' Whole value.
                                    newValue = replaceValue
                                End If
                                searchText = Nothing
                            Next

                            ' The marker is checked again on the combined result of all entries,
                            ' and nothing is written if it matches.
                            If newValue = "&ĨȤ" Then Return
                            ' REPLACE
                            TranslateString2Exif(exifSource, valueReplace.Variable, newValue)
                        End If

                    ' A date is replaced only when its CStr text, formatted under the current
                    ' culture, equals the first search entry without regard to case. Any further
                    ' entries are ignored.
                    Case TypeOf tagValue Is DateTime
                        If valueReplace.SearchValue IsNot Nothing AndAlso valueReplace.SearchValue.Length > 0 Then
                            If StrComp(CStr(tagValue), valueReplace.SearchValue(0), CompareMethod.Text) = 0 Then
                                TranslateString2Exif(exifSource, valueReplace.Variable, replaceValue)
                            End If
                        End If
                End Select

            Case Batch.MetaType.IPTC
                iptcData = iptcSource
                ' With no IPTC object the call ends without change.
                If iptcData Is Nothing Then Return

                ' Get metadata value.
                Dim tagValue As Object = TranslateIPTC2String(iptcSource, valueReplace.Variable, -1)

                Select Case True
                    Case tagValue Is Nothing
                        ' Unlike the EXIF branch, only a null or zero-length search list counts as
                        ' empty here. A list holding one empty string does not.
                        If valueReplace.SearchValue Is Nothing OrElse valueReplace.SearchValue.Length = 0 Then
                            If valueReplace.ReplaceValue IsNot Nothing AndAlso valueReplace.ReplaceValue.Length > 0 Then
                                ' In this branch the replacement always passes through
                                ' ReplaceTagVars, with no IPTC data given to it, whether or not it
                                ' contains "$".
                                Dim replaceValue As String = ReplaceTagVars(valueReplace.ReplaceValue, exifSource, Nothing, fileName)
                                If replaceValue = "&ĨȤ" Then Return
                                TranslateString2IPTC(iptcSource, valueReplace.Variable, replaceValue)
                            End If
                        End If

                    ' For list fields the list is rewritten only when every search entry equals
                    ' some element.
                    Case TypeOf tagValue Is String()
                        Dim allFound As Boolean = True
                        If valueReplace.SearchValue Is Nothing Then Return

                        ' foundIndex has one slot per search entry. Each slot holds the index of
                        ' the first element matching that entry, or -1 when none does.
                        Dim foundIndex As Integer() = New Integer(valueReplace.SearchValue.GetUpperBound(0)) {}
                        For n As Integer = 0 To valueReplace.SearchValue.GetUpperBound(0)
                            ' The search text is stored in the form field just before FindIndex
                            ' runs, because the Predicate(Of String) delegate receives only the
                            ' array element.
                            mv_FindArrayString = valueReplace.SearchValue(n)
                            foundIndex(n) = Array.FindIndex(CType(tagValue, String()), New Predicate(Of String)(AddressOf EqualsFindArrayString))
                            If foundIndex(n) = -1 Then allFound = False
                        Next

                        ' Matched elements are set to "" rather than removed. Two search entries
                        ' that match the same element find the same index, so that element is
                        ' blanked once.
                        If allFound Then
                            For n As Integer = 0 To foundIndex.GetUpperBound(0)
                                If foundIndex(n) > -1 Then CType(tagValue, String())(foundIndex(n)) = ""
                            Next

                            ' Elements are joined with ChrW(1) plus a trailing ChrW(1), so the
                            ' expanded replacement lands as a new last element. Example:
                            ' {"a","","c"} with replacement "d" gives a, empty, c, d separated by
                            ' ChrW(1).
                            Dim joined As String = String.Join(ChrW(1), CType(tagValue, String())) & ChrW(1)
                            Dim newValue As String = ReplaceTagVars(valueReplace.ReplaceValue, exifSource, Nothing, fileName)
                            ' Here Contains is used, so the marker anywhere in the expanded
                            ' replacement stops the write.
                            If newValue.Contains("&ĨȤ") Then Return
                            ' A Nothing ReplaceValue adds no new element; the emptied entries are
                            ' still written back.
                            If valueReplace.ReplaceValue IsNot Nothing Then joined &= newValue

                            joined.Trim(ChrW(0))
                            Dim separator As String = ""
                            Do While InStr(joined, separator) > 0
                                separator = Replace(separator, separator, ChrW(1))
                            Loop

                            If separator.Length = 0 Then
                                TranslateString2IPTC(iptcSource, valueReplace.Variable, "")
                                Return
                            End If

                            Dim values As String() = Split(separator, ChrW(1))
                            ' Array.Sort uses the default string comparer, so the written list is
                            ' sorted and the original element order is lost.
                            Array.Sort(values)
                            TranslateString2IPTC(iptcSource, valueReplace.Variable, values)
                        End If

                    Case TypeOf tagValue Is String
                        If valueReplace.SearchValue Is Nothing Then Return
                        ' A single text value accepts exactly one search entry. An empty list or
                        ' one with several entries writes nothing.
                        If valueReplace.SearchValue.Length = 0 OrElse valueReplace.SearchValue.Length > 1 Then Return

                        Dim searchText As String = valueReplace.SearchValue(0)
                        Select Case True
                            Case searchText.StartsWith("(ģ") AndAlso searchText.EndsWith("#")
                                ' Text at the end.
                                If searchText.Length > 3 Then
                                    ' The end-match text drops the two-character prefix and the
                                    ' one-character "#" suffix. The comparison ignores case, so
                                    ' "_raw" matches "photo_RAW".
                                    searchText = searchText.Substring(2, searchText.Length - 3)
                                    If CStr(tagValue).EndsWith(searchText, StringComparison.OrdinalIgnoreCase) Then
                                        ' When the searched text is the whole value, the field is
                                        ' cleared and the replacement is not written.
                                        If CStr(tagValue).Length = searchText.Length Then
                                            TranslateString2IPTC(iptcSource, valueReplace.Variable, "")
                                        Else
                                            TranslateString2IPTC(iptcSource, valueReplace.Variable, CStr(tagValue).Substring(0, CStr(tagValue).Length - searchText.Length) & ReplaceTagVars(valueReplace.ReplaceValue, exifSource, Nothing, fileName))
                                        End If
                                    End If
                                    ' This Return runs for any end entry longer than 3 characters,
                                    ' whether or not it matched, so the whole-value test below is
                                    ' skipped. Only entries too short to hold search text fall
                                    ' through to it.
                                    Return
                                End If

                            Case searchText.StartsWith("#") AndAlso searchText.EndsWith(" ī")
                                ' Text at the start.
                                If searchText.Length > 3 Then
                                    ' The start-match text drops the one-character "#" prefix and
                                    ' the two-character suffix. The Substring(searchText.Length,
                                    ' ...) below keeps the rest of the value after the matched
                                    ' start, and the expanded replacement is joined to the end of
                                    ' that rest.
                                    searchText = searchText.Substring(1, searchText.Length - 3)
                                    If CStr(tagValue).StartsWith(searchText, StringComparison.OrdinalIgnoreCase) Then
                                        If CStr(tagValue).Length = searchText.Length Then
                                            TranslateString2IPTC(iptcSource, valueReplace.Variable, "")
                                        Else
                                            TranslateString2IPTC(iptcSource, valueReplace.Variable, CStr(tagValue).Substring(searchText.Length, CStr(tagValue).Length - searchText.Length) & ReplaceTagVars(valueReplace.ReplaceValue, exifSource, Nothing, fileName))
                                        End If
                                    End If
                                    ' As with end matches, a start entry long enough to hold text
                                    ' returns here whether or not it matched.
                                    Return
                                End If

                            Case searchText.StartsWith("(ģ") AndAlso searchText.EndsWith(" ī")
                                ' Text contained anywhere.
                                If searchText.Length > 4 Then
                                    searchText = searchText.Substring(2, searchText.Length - 4)
                                    ' Both sides are lower-cased to test containment without
                                    ' regard to case. Replace with start 1, count 1 and
                                    ' CompareMethod.Text then swaps only the first occurrence,
                                    ' also ignoring case.
                                    If CStr(tagValue).ToLower().Contains(searchText.ToLower()) Then
                                        If CStr(tagValue).Length = searchText.Length Then
                                            TranslateString2IPTC(iptcSource, valueReplace.Variable, "")
                                        Else
                                            TranslateString2IPTC(iptcSource, valueReplace.Variable, Replace(CStr(tagValue), searchText, ReplaceTagVars(valueReplace.ReplaceValue, exifSource, Nothing, fileName), 1, 1, CompareMethod.Text))
                                        End If
                                    End If
                                    ' A contained-text entry longer than 4 characters ends the
                                    ' call here, matched or not.
                                    Return
                                End If
                        End Select

                        ' Whole value.
                        If StrComp(CStr(tagValue), searchText, CompareMethod.Text) = 0 Then
                            ' A whole-value match, ignoring case, writes the expanded replacement
                            ' unless it equals the marker string.
                            Dim newValue As String = ReplaceTagVars(valueReplace.ReplaceValue, exifSource, Nothing, fileName)
                            If newValue = "&ĨȤ" Then Return
                            ' REPLACE
                            TranslateString2IPTC(iptcSource, valueReplace.Variable, newValue)
                        End If
                End Select

            ' Any other MetaType changes nothing.
            Case Else : Return
        End Select
    End Sub
#End Region

#Region "XMP"
    ''' <summary>
    '''     Processes the XMP Sidecar Action.
    ''' </summary>
    ''' <param name="iptcSource">IPTC object.</param>
    ''' <param name="exifSource">EXIF Metadata object.</param>
    ''' <param name="xmpDoc">XMP object.</param>
    ''' <param name="converters">ConvertFrom objects.</param>
    ''' <param name="transfer">TransferXMP object.</param>
    Private Sub XMPTransfer(ByVal iptcSource As IPTC, ByVal exifSource As Tiff, ByVal xmpDoc As Document,
                            ByVal converters As ConvertFrom(), ByVal transfer As Batch.TransferXMP)
        ' For each source that exists, a converter reporting CanDoAction is rebuilt from the
        ' current EXIF or IPTC object and the old converter's XMLDoc, so later imports read this
        ' file's data. Slot 0 holds the EXIF converter and slot 1 the IPTC one. Arrays are
        ' references, so the caller's array receives the new converters too.
        If exifSource IsNot Nothing Then If converters(0) IsNot Nothing Then If converters(0).CanDoAction Then converters(0) = New ConvertFromTiff(exifSource, converters(0).XMLDoc)
        If iptcSource IsNot Nothing Then If converters(1) IsNot Nothing Then If converters(1).CanDoAction Then converters(1) = New ConvertFromIPTC(iptcSource, converters(1).XMLDoc)

        With transfer.Parameter
            Select Case .Action

                Case Batch.XMPAction.NoAction
                    Return

                Case Batch.XMPAction.Delete
                    ' Delete removes the node named by XMPString and touches no EXIF or IPTC
                    ' field.
                    xmpDoc.RemoveXMPNode(.XMPString)
                    Return

                Case Batch.XMPAction.ToXMP
                    ' Each listed EXIF tag is imported through the method for its IFD position.
                    ' IOPIFD, Page and any other position import nothing.
                    Dim Ex As ConvertFromTiff = converters(0)
                    For Each et As Batch.ExifTagInfo In .ExifTags
                        Select Case et.IFDPos
                            Case IFDPos.Page0 : Ex.ImportTiffTag(et.Tag)
                            Case IFDPos.ExifIFD : Ex.ImportExifTag(et.Tag)
                            Case IFDPos.GPSIFD : Ex.ImportGPSTag(et.Tag)
                            Case IFDPos.IOPIFD
                            Case IFDPos.Page
                            Case Else
                        End Select
                    Next
                    Ex = Nothing

                    Dim Ip As ConvertFromIPTC = converters(1)

                    ' Every listed IPTC tag is imported as an application tag through the IPTC
                    ' converter.
                    For n As Integer = 0 To .IPTCTags.Count - 1
                        Ip.ImportApplicationTag(.IPTCTags(n))
                    Next
                    Ip = Nothing

                    Return

                Case Batch.XMPAction.FromXMP
                    ' XMPString is split on ":". The first piece names the INI section, and the
                    ' second is the key used when MultiXMP is off; any further pieces are ignored.
                    Dim xmpSplit As String() = .XMPString.Split(":"c)
                    Dim items As INI.FileBase = xmpDoc.XMPItems
                    If items.SectionExists(xmpSplit(0)) Then
                        Dim section As INI.Section = items.Item(xmpSplit(0), True)
                        Dim Value As String()

                        If .MultiXMP Then
                            ' In multi mode a missing XMPList means there is nothing to read.
                            If .XMPList Is Nothing Then Return
                            ReDim Value(.XMPList.GetUpperBound(0))
                            For n As Integer = 0 To Value.GetUpperBound(0)
                                ' Each XMPList entry yields one element: that key's values joined
                                ' with "-", or "" when the key is absent. Value therefore always
                                ' has one element per list entry.
                                Dim keyValues As String() = section.KeyArray(.XMPList(n))
                                If keyValues Is Nothing Then
                                    Value(n) = ""
                                Else
                                    Value(n) = String.Join("-", keyValues)
                                End If
                            Next
                        Else
                            Value = section.KeyArray(xmpSplit(1))
                        End If

                        ' A missing key ends the call without writing anything.
                        If Value Is Nothing Then Return
                        ' A single value is written as a string to every listed EXIF and IPTC tag.
                        ' More than one value is written as the whole array. An empty array
                        ' matches neither case and writes nothing.
                        Select Case Value.Length
                            Case 1
                                For n As Integer = 0 To .ExifTags.Count - 1
                                    TranslateString2Exif(exifSource, .ExifTags(n), Value(0))
                                Next
                                For n As Integer = 0 To .IPTCTags.Count - 1
                                    TranslateString2IPTC(iptcSource, .IPTCTags(n), Value(0))
                                Next
                            Case Is > 1
                                For n As Integer = 0 To .ExifTags.Count - 1
                                    TranslateString2Exif(exifSource, .ExifTags(n), Value)
                                Next
                                For n As Integer = 0 To .IPTCTags.Count - 1
                                    TranslateString2IPTC(iptcSource, .IPTCTags(n), Value)
                                Next
                        End Select
                        section = Nothing
                    End If
                    items = Nothing
                    Return
            End Select
        End With
    End Sub
#End Region

End Class
