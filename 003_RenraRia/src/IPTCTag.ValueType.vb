' Chooses, for an IPTC tag identified by its record section and tag byte, which IPTCValueType its
' data should be read as, and gives a per-tag Boolean from UnoEntry. The instance ValueType works
' from the tag's own Section, Tag and stored mv_Value, so several numeric answers depend on how
' many entries the value currently holds. The Shared ValueType answers from section and tag number
' alone, so it can be asked before any value exists. UnoEntry has the same split: the instance
' form only passes its Section and Tag to the Shared lookup table. Tags that are not listed in a
' record fall back to Binary in both forms of ValueType.
Imports RenraRia.Localization

Partial Public Class IPTCTag
    Implements ILocalizationResource

    ''' <summary>
    ''' Numeric tags report UShort only when mv_Value holds at least two entries, so a value that is
    ''' too short is not typed as a two-byte number. When such a tag has fewer entries, no Return
    ''' runs, and the function ends with IPTCValueType's zero value instead of Binary.
    ''' </summary>
    Public Function ValueType() As IPTCValueType
        Select Case Section

            Case IPTCRecord.Envelope
                ' The Byte Tag is converted implicitly to this record's own tag enum, which relies
                ' on Option Strict being off. Each record case reads the same byte against a
                ' different enum, so one number can mean a different tag in each section.
                Dim tg As IPTCEnvelopeTag = Tag
                Select Case tg
                    Case IPTCEnvelopeTag.Version, IPTCEnvelopeTag.FileFormat, IPTCEnvelopeTag.FileVersion
                        ' For example, a Version value with Count 1 fails this check and leaves
                        ' the inner Select without returning anything.
                        If mv_Value.Count >= 2 Then
                            Return IPTCValueType.UShort
                        End If
                    Case IPTCEnvelopeTag.DateSent
                        Return IPTCValueType.Date
                    Case IPTCEnvelopeTag.TimeSent
                        Return IPTCValueType.UTCDateTime
                    Case IPTCEnvelopeTag.ARMIdentifier
                        ' ARMIdentifier follows the same two-entry rule as the version and format
                        ' tags.
                        If mv_Value.Count >= 2 Then
                            Return IPTCValueType.UShort
                        End If
                    Case IPTCEnvelopeTag.ARMVersion
                        If mv_Value.Count >= 2 Then
                            ' The bare literal 4 is converted to IPTCValueType and returned as it
                            ' is, behind the same two-entry guard.
                            Return 4
                        End If
                    ' Envelope tags with no case, including bytes that match no enum member, are
                    ' reported as Binary, so their data is kept raw.
                    Case Else
                        Return IPTCValueType.Binary
                End Select

            Case IPTCRecord.Application
                Dim tg As IPTCApplicationTag = Tag
                Select Case tg
                    Case IPTCApplicationTag.Version
                        If mv_Value.Count >= 2 Then
                            Return IPTCValueType.UShort
                        End If
                    Case IPTCApplicationTag.Urgency
                        ' Urgency needs only one entry, unlike the two-entry checks. With an empty
                        ' value, this tag also ends with the enum's zero value.
                        If mv_Value.Count > 0 Then
                            Return 3
                        End If
                    Case IPTCApplicationTag.ReleaseDate
                        ' ReleaseDate returns the literal 6 without any check on the value's
                        ' length.
                        Return 6
                    Case IPTCApplicationTag.ReleaseTime
                        Return IPTCValueType.UTCDateTime
                    ' None of the date and time tags inspect mv_Value, so an empty value still
                    ' reports Date or UTCDateTime.
                    Case IPTCApplicationTag.ExpirationDate
                        Return IPTCValueType.Date
                    Case IPTCApplicationTag.ExpirationTime
                        Return IPTCValueType.UTCDateTime
                    Case IPTCApplicationTag.ReferenceDate, IPTCApplicationTag.DateCreated
                        Return IPTCValueType.Date
                    Case IPTCApplicationTag.TimeCreated
                        Return IPTCValueType.UTCDateTime
                    Case IPTCApplicationTag.DigitalCreationDate
                        Return IPTCValueType.Date
                    Case IPTCApplicationTag.DigitalCreationTime
                        Return IPTCValueType.UTCDateTime
                    Case IPTCApplicationTag.ObjectPreviewFileFormat, IPTCApplicationTag.ObjectPreviewFileVersion
                        If mv_Value.Count >= 2 Then
                            Return IPTCValueType.UShort
                        End If
                    Case Else
                        Return IPTCValueType.Binary
                End Select

            Case IPTCRecord.NewsPhoto
                ' Width, height, count and range tags use the two-entry rule. Single-byte tags
                ' such as SupplementalType return Byte without a length check, so an empty value
                ' still reports Byte.
                Dim tg As IPTCNewsPhotoTag = Tag
                Select Case tg
                    Case IPTCNewsPhotoTag.Version, IPTCNewsPhotoTag.ImageWidth, IPTCNewsPhotoTag.ImageHeight, IPTCNewsPhotoTag.PixelWidth, IPTCNewsPhotoTag.PixelHeight
                        If mv_Value.Count >= 2 Then
                            Return IPTCValueType.UShort
                        End If
                    Case IPTCNewsPhotoTag.SupplementalType
                        Return IPTCValueType.Byte
                    Case IPTCNewsPhotoTag.ColorRepresentation
                        If mv_Value.Count >= 2 Then
                            Return IPTCValueType.UShort
                        End If
                    Case IPTCNewsPhotoTag.InterchangeColorSpace, IPTCNewsPhotoTag.ColorSequence
                        Return IPTCValueType.Byte
                    Case IPTCNewsPhotoTag.NumIndexEntries
                        If mv_Value.Count >= 2 Then
                            Return IPTCValueType.UShort
                        End If
                    Case IPTCNewsPhotoTag.BitsPerSample, IPTCNewsPhotoTag.SampleStructure, IPTCNewsPhotoTag.ScanningDirection, IPTCNewsPhotoTag.ImageRotation
                        Return IPTCValueType.Byte
                    Case IPTCNewsPhotoTag.QuantizationMethod, IPTCNewsPhotoTag.ExcursionTolerance, IPTCNewsPhotoTag.BitsPerComponent
                        Return IPTCValueType.Byte
                    Case IPTCNewsPhotoTag.MaximumDensityRange, IPTCNewsPhotoTag.GammaCompensatedValue
                        If mv_Value.Count >= 2 Then
                            Return IPTCValueType.UShort
                        End If
                    Case Else
                        Return IPTCValueType.Binary
                End Select

            ' Every other record, including the object records, is read as Binary for any tag.
            Case Else
                Return IPTCValueType.Binary
        End Select
    End Function

    ''' <summary>
    ''' Maps a section and tag number to a type without looking at any stored value. The result
    ''' therefore does not change with the length of the value. Tags that match no case in their
    ''' record, and any record not listed, leave both Select blocks and reach the final Return
    ''' Binary.
    ''' </summary>
    Public Shared Function ValueType(ByVal Section As IPTCRecord, ByVal Tag As Byte) As IPTCValueType
        Select Case Section

            Case IPTCRecord.Envelope
                Dim tg As IPTCEnvelopeTag = Tag
                Select Case tg
                    Case IPTCEnvelopeTag.Version
                        Return IPTCValueType.UShort
                    Case IPTCEnvelopeTag.FileFormat, IPTCEnvelopeTag.FileVersion
                        ' Some cases return bare numbers converted to IPTCValueType. These are
                        ' passed through unchanged, with no check against the enum's members.
                        Return 4
                    Case IPTCEnvelopeTag.DateSent
                        Return IPTCValueType.Date
                    Case IPTCEnvelopeTag.TimeSent
                        Return IPTCValueType.UTCDateTime
                    Case IPTCEnvelopeTag.ARMIdentifier
                        Return 4
                    Case IPTCEnvelopeTag.ARMVersion
                        Return IPTCValueType.UShort
                End Select

            Case IPTCRecord.Application
                Dim tg As IPTCApplicationTag = Tag
                Select Case tg
                    Case IPTCApplicationTag.Version
                        Return IPTCValueType.UShort
                    Case IPTCApplicationTag.Urgency
                        ' Here Urgency is typed as Integer from the tag alone, with no minimum
                        ' entry count.
                        Return IPTCValueType.Integer
                    Case IPTCApplicationTag.ReleaseDate
                        Return IPTCValueType.Date
                    Case IPTCApplicationTag.ReleaseTime
                        Return IPTCValueType.UTCDateTime
                    Case IPTCApplicationTag.ExpirationDate
                        Return IPTCValueType.Date
                    Case IPTCApplicationTag.ExpirationTime
                        Return IPTCValueType.UTCDateTime
                    Case IPTCApplicationTag.ReferenceDate, IPTCApplicationTag.DateCreated
                        Return IPTCValueType.Date
                    Case IPTCApplicationTag.TimeCreated
                        Return IPTCValueType.UTCDateTime
                    Case IPTCApplicationTag.DigitalCreationDate
                        ' The digital creation date and time return the literals 6 and 7 rather
                        ' than named members.
                        Return 6
                    Case IPTCApplicationTag.DigitalCreationTime
                        Return 7
                    Case IPTCApplicationTag.ObjectPreviewFileFormat
                        Return 4
                    Case IPTCApplicationTag.ObjectPreviewFileVersion
                        Return IPTCValueType.UShort
                End Select

            Case IPTCRecord.NewsPhoto
                Dim tg As IPTCNewsPhotoTag = Tag
                Select Case tg
                    ' NewsPhoto's dimension, count and range tags return UShort directly.
                    ' Byte-sized tags return Byte.
                    Case IPTCNewsPhotoTag.Version, IPTCNewsPhotoTag.ImageWidth, IPTCNewsPhotoTag.ImageHeight
                        Return IPTCValueType.UShort
                    Case IPTCNewsPhotoTag.PixelWidth, IPTCNewsPhotoTag.PixelHeight
                        Return IPTCValueType.UShort
                    Case IPTCNewsPhotoTag.SupplementalType
                        Return IPTCValueType.Byte
                    Case IPTCNewsPhotoTag.ColorRepresentation
                        Return IPTCValueType.UShort
                    Case IPTCNewsPhotoTag.InterchangeColorSpace, IPTCNewsPhotoTag.ColorSequence
                        Return IPTCValueType.Byte
                    Case IPTCNewsPhotoTag.NumIndexEntries
                        Return IPTCValueType.UShort
                    Case IPTCNewsPhotoTag.BitsPerSample, IPTCNewsPhotoTag.SampleStructure, IPTCNewsPhotoTag.ScanningDirection
                        Return IPTCValueType.Byte
                    Case IPTCNewsPhotoTag.ImageRotation, IPTCNewsPhotoTag.QuantizationMethod
                        Return IPTCValueType.Byte
                    Case IPTCNewsPhotoTag.ExcursionTolerance
                        ' ExcursionTolerance returns the literal 5 rather than a named member.
                        Return 5
                    Case IPTCNewsPhotoTag.BitsPerComponent
                        Return IPTCValueType.Byte
                    Case IPTCNewsPhotoTag.MaximumDensityRange, IPTCNewsPhotoTag.GammaCompensatedValue
                        Return IPTCValueType.UShort
                End Select
        End Select
        ' This is the single exit for everything not matched above. For example,
        ' ValueType(IPTCRecord.NewsPhoto, b) returns Binary here for any byte b that has no
        ' NewsPhoto case.
        Return IPTCValueType.Binary
    End Function

    ''' <summary>
    ''' Delegates to the Shared table using this tag's Section and Tag, so the instance and Shared
    ''' answers cannot differ for the same tag.
    ''' </summary>
    Public Function UnoEntry() As Boolean
        Return UnoEntry(Section, Tag)
    End Function

    ''' <summary>
    ''' A table of per-tag Boolean flags, keyed by record section and raw tag number. In Envelope
    ''' and Application, only the listed numbers return from their case. Any other number leaves the
    ''' inner Select and reaches Return False. For example, UnoEntry(IPTCRecord.Envelope, 255) is
    ''' False, while UnoEntry(IPTCRecord.NewsPhoto, 255) is True.
    ''' </summary>
    Public Shared Function UnoEntry(ByVal Section As IPTCRecord, ByVal Tag As Byte) As Boolean
        Select Case Section

            Case IPTCRecord.Envelope
                ' Tags are compared here as raw Byte numbers, not through the tag enums that
                ' ValueType uses. Renaming or renumbering an enum member therefore does not change
                ' this table.
                Dim tg As Byte = Tag
                Select Case tg
                    Case 0 : Return True
                    ' Envelope numbers 5 and 50 are the only entries in this record that give
                    ' False explicitly.
                    Case 5 : Return False
                    Case 20 : Return True
                    Case 22 : Return True
                    Case 30 : Return True
                    Case 40 : Return True
                    Case 50 : Return False
                    Case 60 : Return True
                    Case 70 : Return True
                    Case 80 : Return True
                    Case 90 : Return True
                    Case 100 : Return True
                    Case 120 : Return True
                    Case 122 : Return True
                End Select

            Case IPTCRecord.Application
                ' Adding an Application tag needs both its number and its flag. A number left out
                ' of the list yields False, not True.
                Dim tg As Byte = Tag
                Select Case tg
                    Case 0 : Return True
                    Case 3 : Return True
                    Case 4 : Return False
                    Case 5 : Return True
                    Case 7 : Return True
                    Case 8 : Return True
                    Case 10 : Return True
                    Case 12 : Return False
                    Case 15 : Return True
                    Case 20 : Return False
                    Case 22 : Return True
                    Case 25 : Return False
                    Case 26 : Return False
                    Case 27 : Return False
                    Case 30 : Return True
                    Case 35 : Return True
                    Case 37 : Return True
                    Case 38 : Return True
                    Case 40 : Return True
                    Case 42 : Return True
                    Case 45 : Return False
                    Case 47 : Return False
                    Case 50 : Return False
                    Case 55 : Return True
                    Case 60 : Return True
                    Case 62 : Return True
                    Case 63 : Return True
                    Case 65 : Return True
                    Case 70 : Return True
                    Case 75 : Return True
                    Case 80 : Return False
                    Case 85 : Return False
                    Case 90 : Return True
                    Case 92 : Return True
                    Case 95 : Return True
                    Case 100 : Return True
                    Case 101 : Return True
                    Case 103 : Return True
                    Case 105 : Return True
                    Case 110 : Return True
                    Case 115 : Return True
                    Case 116 : Return True
                    Case 118 : Return False
                    Case 120 : Return True
                    Case 122 : Return False
                    Case 125 : Return True
                    Case 130 : Return True
                    Case 131 : Return True
                    Case 135 : Return True
                    Case 150 : Return True
                    Case 151 : Return True
                    Case 152 : Return True
                    Case 153 : Return True
                    Case 154 : Return True
                    Case 200 : Return True
                    Case 201 : Return True
                    Case 202 : Return True
                End Select

            ' NewsPhoto, PreObject, Object and PostObject each return True without looking at Tag.
            Case IPTCRecord.NewsPhoto
                Return True

            Case IPTCRecord.PreObject
                Return True

            Case IPTCRecord.Object
                Return True

            Case IPTCRecord.PostObject
                Return True

            ' Unnamed sections also return True, so only Envelope and Application can ever produce
            ' False.
            Case Else
                Return True
        End Select
        ' Reached only when an Envelope or Application tag number has no case in its list.
        Return False
    End Function

End Class
