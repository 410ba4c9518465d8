' Translates a document's XMP properties into a new IPTC record set. The properties are held as an
' INI structure with one section per namespace and one key per property. Export creates a fresh
' IPTC object in _IPTC and marks it UTF-8. It then walks the sections and hands each recognised
' namespace section to one of three schema mappers. All mappers write into the shared _IPTC, so a
' mapper that runs later sees, and can rewrite, tags written earlier. Each mapper copies single
' values into Application record tags, merges list-like values with tags already present and
' reimports them, and for other keys looks for an IPTC application tag whose enum name matches the
' key name.
Imports RenraRia.Picture.IPTC
Imports RenraRia.Picture.XMP.[NameSpace]
Imports RenraRia.Types
Imports RenraRia.Dialog.Routinen

Namespace RenraRia.Picture.XMP
    Partial Public Class ConvertToIPTC
        Inherits ConvertTo

        ''' <summary>
        ''' XMP items of the document given to the constructor; Export reads them and nothing here
        ''' replaces them afterwards.
        ''' </summary>
        Protected _INI As INI.FileBase
        ''' <summary>
        ''' Target of the last Export call; the schema mappers write into it, so they can only run
        ''' after Export has created it.
        ''' </summary>
        Protected _IPTC As IPTC

        ''' <summary>
        ''' Only d.XMPItems is kept, and reading it means d must not be Nothing.
        ''' </summary>
        Public Sub New(ByVal d As Document)

            _INI = d.XMPItems

        End Sub

        Public Function Export() As IPTC

            ' A new IPTC object is created on each call, so a later Export never touches a result
            ' that was already returned.
            _IPTC = New IPTC

            ' The charset is set before any tag is imported, and the envelope CodedCharacterSet
            ' tag stores the literal string given here.
            _IPTC.CodeSet = BinaryCharSet.UTF8
            _IPTC.TagAdd(IPTCEnvelopeTag.CodedCharacterSet, "7.2.5.6")
            ' Counting starts at 1, so the section at index 0 never reaches a mapper; with Count 0
            ' or 1 the result holds only the envelope tag added above.
            For Index As Integer = 1 To _INI.Count - 1

                Dim Item As INI.Section = _INI.Item(Index)

                ' Sections are matched by exact name and any other section is ignored. Section
                ' order decides mapper order, which matters because the list merges read tags that
                ' earlier mappers wrote.
                Select Case Item.Name
                    Case NameSpaceNames.IPTC4XMP
                        ToIPTCCoreSchema(Item)
                    Case NameSpaceNames.Iptc4xmpExt
                        ToIPTCExtensionSchema(Item)
                    Case NameSpaceNames.XMP
                        ToBasicSchema(Item)
                End Select

            Next

            Return _IPTC

        End Function

        Protected Sub ToBasicSchema(ByVal Item As INI.Section)

            ' The same key array is read again inside the branches through Item, so the branches
            ' see every key of the section, not just the current one.
            Dim Keys() As INI.Key = Item.Keys

            ' Key 0 is skipped; an empty array has upper bound -1, so the loop does not run at
            ' all.
            For KeyIndex As Integer = 1 To Keys.GetUpperBound(0)

                ' The comparison uses the lower-cased key name, so each case label is compared
                ' against lower-case text.
                Select Case Keys(KeyIndex).Name.ToLower

                    Case BasicSchemaPropertiesProp.BasicSchemaProp.CreateDate

                        With Keys(KeyIndex)

                            ' The raw string value is handed to TagImport without any conversion;
                            ' the next matched properties follow the same pattern.
                            _IPTC.TagImport(IPTCRecord.Application, CByte(IPTCApplicationTag.ByLineTitle), .Value)

                        End With

                    Case BasicSchemaPropertiesProp.BasicSchemaProp.Rating

                        With Keys(KeyIndex)

                            _IPTC.TagImport(IPTCRecord.Application, CByte(IPTCApplicationTag.WriterEditor), .Value)

                        End With

                    Case NamespaceHelpLib.AddressMode

                        With Keys(KeyIndex)

                            _IPTC.TagImport(IPTCRecord.Application, CByte(IPTCApplicationTag.Category), .Value)

                        End With

                    Case NamespaceHelpLib.EncodingMode

                        With Keys(KeyIndex)

                            _IPTC.TagImport(IPTCRecord.Application, CByte(IPTCApplicationTag.City), .Value)

                        End With

                    Case ""

                        With Keys(KeyIndex)

                            _IPTC.TagImport(IPTCRecord.Application, CByte(IPTCApplicationTag.CountryPrimaryLocationName), .Value)

                        End With

                    Case ""

                        With Keys(KeyIndex)

                            _IPTC.TagImport(IPTCRecord.Application, CByte(IPTCApplicationTag.Credit), .Value)

                        End With

                    Case ""

                        Dim Value As UTCDateTime = UTCDateTime.FromString(Keys(KeyIndex).Value, TimeBasics.DateTimeType.XMPStandard)

                        _IPTC.TagImport(IPTCRecord.Application, CByte(IPTCApplicationTag.DateCreated), Value)
                        _IPTC.TagImport(IPTCRecord.Application, CByte(IPTCApplicationTag.TimeCreated), Value)

                    Case ""

                        With Keys(KeyIndex)

                            _IPTC.TagImport(IPTCRecord.Application, CByte(IPTCApplicationTag.Headline), New Binary(.Value, Nothing, "7.2.5.6", BinaryCharSet.Default, -1))

                        End With

                    Case ""

                        With Keys(KeyIndex)

                            _IPTC.TagImport(IPTCRecord.Application, CByte(IPTCApplicationTag.SpecialInstructions), .Value)

                        End With

                    Case ""

                        With Keys(KeyIndex)

                            _IPTC.TagImport(IPTCRecord.Application, CByte(IPTCApplicationTag.Source), .Value)

                        End With

                    Case ""

                        With Keys(KeyIndex)

                            _IPTC.TagImport(IPTCRecord.Application, CByte(IPTCApplicationTag.ProvinceState), .Value)

                        End With

                    Case ""

                        With Keys(KeyIndex)

                            Dim temp() As String = Item.KeyArray(""), PropList As IPTCTag() = _IPTC.Tag(IPTCRecord.Application, CByte(IPTCApplicationTag.SupplementalCategories))
                            Dim Index As Integer = temp.GetUpperBound(0)

                            ReDim Preserve temp(Index + PropList.Length)

                            For PropCount As Integer = 0 To PropList.Length - 1
                                temp(Index + 1 + PropCount) = CType(PropList(PropCount).Value, Binary).getASCIIZ(0, 0)
                            Next

                            Dim Categories As String() = SplitKeywords(temp, True)

                            _IPTC.TagDelete(IPTCRecord.Application, CByte(IPTCApplicationTag.SupplementalCategories))

                            For PropCount As Integer = 0 To Categories.GetUpperBound(0)

                                _IPTC.TagImport(IPTCRecord.Application, CByte(IPTCApplicationTag.SupplementalCategories), Categories(PropCount))

                            Next

                        End With

                    Case ""

                        With Keys(KeyIndex)

                            _IPTC.TagImport(IPTCRecord.Application, CByte(IPTCApplicationTag.OriginalTransmissionReference), .Value)

                        End With

                    Case ""

                        With Keys(KeyIndex)

                            _IPTC.TagImport(IPTCRecord.Application, CByte(IPTCApplicationTag.Urgency), .Value)

                        End With

                    Case ""

                        With Keys(KeyIndex)

                            _IPTC.TagImport(IPTCRecord.Application, CByte(IPTCApplicationTag.ObjectAttributeReference), .Value)

                        End With

                    ' Fallback for keys not matched above: the key name decides both the target
                    ' tag and whether the value is treated as a list.
                    Case Else

                        Dim KeyWordsDone As Boolean = True

                        ' List branch: tags of this kind are replaced, not merged, so values
                        ' written by an earlier section for the same tag are lost.
                        If KeyWordsDone AndAlso Keys(KeyIndex).Name.EndsWith(NamespaceHelpLib.BagAdd) Then

                            ' The last three characters of the name are dropped. For example,
                            ' "Credit" followed by a three-character suffix gives "Credit", which
                            ' TryParse (ignoring case) maps to IPTCApplicationTag.Credit.
                            Dim Prop As String = Keys(KeyIndex).Name.Substring(0, Keys(KeyIndex).Name.Length - 3), Tag As IPTCApplicationTag

                            ' A name that matches no enum member is skipped silently, with no tag
                            ' and no error.
                            If [Enum].TryParse(Prop, True, Tag) Then

                                ' The values come from the section's key array named by the
                                ' stripped name, not from this key's own value.
                                Dim SplitValues As String() = SplitKeywords(Item.KeyArray(Prop), True)

                                ' Deleting first means the tag ends up holding exactly the split
                                ' values, with no leftovers from earlier imports.
                                _IPTC.TagDelete(IPTCRecord.Application, CByte(Tag))

                                For PropCount As Integer = 0 To SplitValues.GetUpperBound(0)

                                    _IPTC.TagImport(IPTCRecord.Application, CByte(Tag), SplitValues(PropCount))

                                Next

                            End If

                        ElseIf KeyWordsDone AndAlso Keys(KeyIndex).Name.EndsWith(NamespaceHelpLib.SeqAdd) Then

                        Else

                            ' Plain keys are shortened by the same three characters before the
                            ' enum lookup, and the single value is then imported unchanged.
                            Dim Prop As String = Keys(KeyIndex).Name.Substring(0, Keys(KeyIndex).Name.Length - 3), Tag As IPTCApplicationTag

                            If [Enum].TryParse(Prop, True, Tag) Then

                                _IPTC.TagImport(IPTCRecord.Application, CByte(Tag), Keys(KeyIndex).Value)

                            End If

                        End If

                End Select

            Next

        End Sub

        ''' <summary>
        ''' Maps the Iptc4xmpExt section using the same three kinds of handling as the basic mapper:
        ''' direct copies, merges into SubjectReference, and the enum-name fallback.
        ''' </summary>
        Protected Sub ToIPTCExtensionSchema(ByVal Item As INI.Section)

            Dim Keys() As INI.Key = Item.Keys

            ' As in the other mappers, key 0 is not visited.
            For KeyIndex As Integer = 1 To Keys.GetUpperBound(0)

                Select Case Keys(KeyIndex).Name.ToLower

                    Case BasicSchemaPropertiesProp.BasicSchemaProp.Rating

                        With Keys(KeyIndex)

                            _IPTC.TagImport(IPTCRecord.Application, CByte(IPTCApplicationTag.CountryPrimaryLocationCode), .Value)

                        End With

                    Case Iptc4xmpExtProp.OrganisationInImageNameProp

                        With Keys(KeyIndex)

                            _IPTC.TagImport(IPTCRecord.Application, CByte(IPTCApplicationTag.SubLocation), .Value)

                        End With

                    Case Iptc4xmpExtProp.EditorialUpdateProp

                        With Keys(KeyIndex)

                            ' Merge: the section's key array named "" gives the new entries, and
                            ' the existing SubjectReference tags are appended after them.
                            Dim temp() As String = Item.KeyArray(""), PropList As IPTCTag() = _IPTC.Tag(IPTCRecord.Application, CByte(IPTCApplicationTag.SubjectReference))
                            Dim Index As Integer = temp.GetUpperBound(0)

                            ' Example: if temp has upper bound 1 (two entries) and there are three
                            ' existing tags, temp grows to upper bound 4 and the old values fill
                            ' indexes 2 to 4.
                            ReDim Preserve temp(Index + PropList.Length)

                            For PropCount As Integer = 0 To PropList.Length - 1
                                ' Only the text after the first colon of each stored value is
                                ' kept, so every existing SubjectReference value must contain a
                                ' colon, or element 1 is out of range.
                                temp(Index + 1 + PropCount) = CType(PropList(PropCount).Value, Binary).getASCIIZ(0, 0).Split(":")(1)
                            Next

                            Dim Subjects As String() = SplitKeywords(temp, True)

                            ' The old tags are removed before reimport so that each merged subject
                            ' appears once per SplitKeywords result rather than alongside its
                            ' previous copy.
                            _IPTC.TagDelete(IPTCRecord.Application, CByte(IPTCApplicationTag.SubjectReference))

                            For SubKeys As Integer = 0 To Subjects.GetUpperBound(0)

                                ' Each subject is written back with the fixed prefix "3.0:", which
                                ' restores the shape that the split above removed.
                                _IPTC.TagImport(IPTCRecord.Application, CByte(IPTCApplicationTag.SubjectReference), "3.0" & ":" & Subjects(SubKeys))

                            Next

                        End With

                    Case Iptc4xmpExtProp.JobIDProp

                        With Keys(KeyIndex)

                            ' Unlike the case above, new entries come from this key's own value
                            ' split on single spaces. For example, "a b c" gives three entries
                            ' with upper bound 2; with two existing tags, temp grows to upper
                            ' bound 4.
                            Dim temp() As String = Keys(KeyIndex).Value.Split(" "), PropList As IPTCTag() = _IPTC.Tag(IPTCRecord.Application, CByte(IPTCApplicationTag.SubjectReference))
                            Dim Index As Integer = temp.GetUpperBound(0)

                            ReDim Preserve temp(Index + PropList.Length)

                            For PropCount As Integer = 0 To PropList.Length - 1
                                temp(Index + 1 + PropCount) = CType(PropList(PropCount).Value, Binary).getASCIIZ(0, 0).Split(":")(1)
                            Next

                            Dim Subjects As String() = SplitKeywords(temp, True)

                            _IPTC.TagDelete(IPTCRecord.Application, CByte(IPTCApplicationTag.SubjectReference))

                            For SubKeys As Integer = 0 To Subjects.GetUpperBound(0)

                                _IPTC.TagImport(IPTCRecord.Application, CByte(IPTCApplicationTag.SubjectReference), "3.0" & ":" & Subjects(SubKeys))

                            Next

                        End With

                    ' Same fallback as in ToBasicSchema: list names replace whole tags, plain
                    ' names copy one value, and unknown enum names are ignored.
                    Case Else

                        Dim KeyWordsDone As Boolean = True

                        If KeyWordsDone AndAlso Keys(KeyIndex).Name.EndsWith(NamespaceHelpLib.BagAdd) Then

                            Dim Prop As String = Keys(KeyIndex).Name.Substring(0, Keys(KeyIndex).Name.Length - 3), Tag As IPTCApplicationTag

                            If [Enum].TryParse(Prop, True, Tag) Then

                                Dim SplitValues As String() = SplitKeywords(Item.KeyArray(Prop), True)

                                _IPTC.TagDelete(IPTCRecord.Application, CByte(Tag))

                                For PropCount As Integer = 0 To SplitValues.GetUpperBound(0)

                                    _IPTC.TagImport(IPTCRecord.Application, CByte(Tag), SplitValues(PropCount))

                                Next

                            End If

                        ElseIf KeyWordsDone AndAlso Keys(KeyIndex).Name.EndsWith(NamespaceHelpLib.SeqAdd) Then

                        Else

                            Dim Prop As String = Keys(KeyIndex).Name.Substring(0, Keys(KeyIndex).Name.Length - 3), Tag As IPTCApplicationTag

                            If [Enum].TryParse(Prop, True, Tag) Then

                                _IPTC.TagImport(IPTCRecord.Application, CByte(Tag), Keys(KeyIndex).Value)

                            End If

                        End If

                End Select

            Next

        End Sub

        ''' <summary>
        ''' Maps the Iptc4xmpCore section. Keywords are merged with any existing Keywords tags, a
        ''' few properties are copied directly, and everything else uses the enum-name fallback.
        ''' </summary>
        Protected Sub ToIPTCCoreSchema(ByVal Item As INI.Section)

            Dim Keys() As INI.Key = Item.Keys

            For KeyIndex As Integer = 1 To Keys.GetUpperBound(0)

                Select Case Keys(KeyIndex).Name.ToLower

                    Case BasicSchemaPropertiesProp.BasicSchemaProp.CreateDate

                        With Keys(KeyIndex)

                            ' New keywords come from the key array named ""; existing Keywords
                            ' tags are decoded with getASCIIZ and appended after them.
                            Dim temp() As String = Item.KeyArray(""), PropList As IPTCTag() = _IPTC.Tag(IPTCRecord.Application, CByte(IPTCApplicationTag.Keywords))
                            Dim Index As Integer = temp.GetUpperBound(0)

                            ' Example: one new entry (upper bound 0) plus two existing tags
                            ' resizes temp to upper bound 2, and the old keywords land at indexes
                            ' 1 and 2.
                            ReDim Preserve temp(Index + PropList.Length)

                            For PropCount As Integer = 0 To PropList.Length - 1
                                temp(Index + 1 + PropCount) = CType(PropList(PropCount).Value, Binary).getASCIIZ(0, 0)
                            Next

                            Dim Keywords As String() = SplitKeywords(temp, True)

                            ' All Keywords tags are cleared before reimport, so the tag holds only
                            ' the SplitKeywords output.
                            _IPTC.TagDelete(IPTCRecord.Application, CByte(IPTCApplicationTag.Keywords))

                            For PropCount As Integer = 0 To Keywords.GetUpperBound(0)

                                _IPTC.TagImport(IPTCRecord.Application, CByte(IPTCApplicationTag.Keywords), Keywords(PropCount))

                            Next

                        End With

                    ' The first case that lists "" catches keys with an empty name, so such keys
                    ' go to CaptionAbstract.
                    Case IptcCoreProp.CountryCodeProp, ""

                        With Keys(KeyIndex)

                            _IPTC.TagImport(IPTCRecord.Application, CByte(IPTCApplicationTag.CaptionAbstract), .Value)

                        End With

                    Case IptcCoreProp.DescriptionWriterProp, ""

                        With Keys(KeyIndex)

                            _IPTC.TagImport(IPTCRecord.Application, CByte(IPTCApplicationTag.CopyrightNotice), .Value)

                        End With

                    Case IptcCoreProp.LocationProp, ""

                        With Keys(KeyIndex)

                            _IPTC.TagImport(IPTCRecord.Application, CByte(IPTCApplicationTag.ObjectName), .Value)

                        End With

                    Case ":Scene", ""

                        With Keys(KeyIndex)

                            _IPTC.TagImport(IPTCRecord.Application, CByte(IPTCApplicationTag.ByLine), .Value)

                        End With

                    ' Unmatched core keys use the same suffix-based fallback as the other two
                    ' mappers.
                    Case Else

                        Dim KeyWordsDone As Boolean = True

                        If KeyWordsDone AndAlso Keys(KeyIndex).Name.EndsWith(NamespaceHelpLib.BagAdd) Then

                            Dim Prop As String = Keys(KeyIndex).Name.Substring(0, Keys(KeyIndex).Name.Length - 3), Tag As IPTCApplicationTag

                            If [Enum].TryParse(Prop, True, Tag) Then

                                Dim SplitValues As String() = SplitKeywords(Item.KeyArray(Prop), True)

                                _IPTC.TagDelete(IPTCRecord.Application, CByte(Tag))

                                For PropCount As Integer = 0 To SplitValues.GetUpperBound(0)

                                    _IPTC.TagImport(IPTCRecord.Application, CByte(Tag), SplitValues(PropCount))

                                Next

                            End If

                        ElseIf KeyWordsDone AndAlso Keys(KeyIndex).Name.EndsWith(NamespaceHelpLib.SeqAdd) Then

                        Else

                            Dim Prop As String = Keys(KeyIndex).Name.Substring(0, Keys(KeyIndex).Name.Length - 3), Tag As IPTCApplicationTag

                            If [Enum].TryParse(Prop, True, Tag) Then

                                _IPTC.TagImport(IPTCRecord.Application, CByte(Tag), Keys(KeyIndex).Value)

                            End If

                        End If

                End Select

            Next

        End Sub

    End Class
End Namespace
