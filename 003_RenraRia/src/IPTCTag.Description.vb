Imports IxteRio.SolbeVik
Imports RenraRia.Localization

Partial Public Class IPTCTag
    Implements ILocalizationResource

    ''' <summary>
    ''' Looks up the localized name by record, then by tag number. Any tag not listed, or any record
    ''' not listed, returns the four-digit hex code from xHexTag instead of throwing. A Nothing or
    ''' too-short table still throws.
    ''' </summary>
    Public ReadOnly Property Description As String
        Get
            ' Tag numbers repeat across records, so the record must be matched first. For example,
            ' tag 0 has a different entry in every record.
            Select Case Section
                ' Envelope tags map to ResourceIndex entries 0 through 13 in ascending tag order.
                ' Each branch returns the table entry at that enum value, so the localized table
                ' must follow the enum order, not the tag numbers.
                Case IPTCRecord.Envelope
                    ' Tag is matched as a plain number, and only the listed values hit a resource.
                    ' Gaps between them, such as Envelope tags 21 or 23, drop to Case Else and
                    ' yield the hex code.
                    Select Case Tag
                        ' Tag 0 opens each record's block in ResourceIndex. It gives
                        ' EnvelopeVersion 0, ApplicationVersion 14, NewsPhotoVersion 71,
                        ' PreObjectVersion 97, ObjectVersion 102 and PostObjectVersion 104.
                        Case 0
                            Return _Resources(ResourceIndex.EnvelopeVersion)
                        Case 5
                            Return _Resources(ResourceIndex.Destination)
                        Case 20
                            Return _Resources(ResourceIndex.FileFormat)
                        Case 22
                            Return _Resources(ResourceIndex.FileVersion)
                        Case 30
                            Return _Resources(ResourceIndex.ServiceIdentifier)
                        Case 40
                            Return _Resources(ResourceIndex.EnvelopeNumber)
                        Case 50
                            Return _Resources(ResourceIndex.ProductID)
                        Case 60
                            Return _Resources(ResourceIndex.EnvelopePriority)
                        Case 70
                            Return _Resources(ResourceIndex.DateSent)
                        Case 80
                            Return _Resources(ResourceIndex.TimeSent)
                        Case 90
                            Return _Resources(ResourceIndex.CodedCharacterSet)
                        Case 100
                            Return _Resources(ResourceIndex.UniqueObjectName)
                        Case 120
                            Return _Resources(ResourceIndex.ARMIdentifier)
                        Case 122
                            Return _Resources(ResourceIndex.ARMVersion)
                        ' An Envelope tag outside the fourteen listed ones returns the four-digit
                        ' code instead of a name, so callers get text for every tag and need not
                        ' test for Nothing.
                        Case Else
                            Return xHexTag()
                    End Select
                ' Application is the largest block, with 57 tags covering ResourceIndex 14 through
                ' 70 with no gaps. Adding a tag here means inserting an enum value and a table
                ' entry, which shifts every later index.
                Case IPTCRecord.Application
                    Select Case Tag
                        Case 0
                            Return _Resources(ResourceIndex.ApplicationVersion)
                        ' Tag numbers and indexes differ here. For example, Application tag 3
                        ' returns entry 15, not entry 3.
                        Case 3
                            Return _Resources(ResourceIndex.ObjectTypeReference)
                        Case 4
                            Return _Resources(ResourceIndex.ObjectAttributeReference)
                        Case 5
                            Return _Resources(ResourceIndex.ObjectName)
                        Case 7
                            Return _Resources(ResourceIndex.EditState)
                        Case 8
                            Return _Resources(ResourceIndex.EditorialUpdate)
                        Case 10
                            Return _Resources(ResourceIndex.Urgency)
                        Case 12
                            Return _Resources(ResourceIndex.SubjectReference)
                        Case 15
                            Return _Resources(ResourceIndex.Category)
                        Case 20
                            Return _Resources(ResourceIndex.SupplementalCategories)
                        Case 22
                            Return _Resources(ResourceIndex.FixtureIdentifier)
                        ' Worked trace: Application tag 25 matches this case and returns
                        ' _Resources(25), because Keywords is 25 in the enum. The equal numbers
                        ' hold only for this tag; tag 20 just above returns entry 23.
                        Case 25
                            Return _Resources(ResourceIndex.Keywords)
                        Case 26
                            Return _Resources(ResourceIndex.ContentLocationCode)
                        Case 27
                            Return _Resources(ResourceIndex.ContentLocationName)
                        Case 30
                            Return _Resources(ResourceIndex.ReleaseDate)
                        Case 35
                            Return _Resources(ResourceIndex.ReleaseTime)
                        Case 37
                            Return _Resources(ResourceIndex.ExpirationDate)
                        Case 38
                            Return _Resources(ResourceIndex.ExpirationTime)
                        Case 40
                            Return _Resources(ResourceIndex.SpecialInstructions)
                        Case 42
                            Return _Resources(ResourceIndex.ActionAdvised)
                        Case 45
                            Return _Resources(ResourceIndex.ReferenceService)
                        Case 47
                            Return _Resources(ResourceIndex.ReferenceDate)
                        Case 50
                            Return _Resources(ResourceIndex.ReferenceNumber)
                        Case 55
                            Return _Resources(ResourceIndex.DateCreated)
                        Case 60
                            Return _Resources(ResourceIndex.TimeCreated)
                        Case 62
                            Return _Resources(ResourceIndex.DigitalCreationDate)
                        Case 63
                            Return _Resources(ResourceIndex.DigitalCreationTime)
                        Case 65
                            Return _Resources(ResourceIndex.OriginatingProgram)
                        Case 70
                            Return _Resources(ResourceIndex.ProgramVersion)
                        Case 75
                            Return _Resources(ResourceIndex.ObjectCycle)
                        Case 80
                            Return _Resources(ResourceIndex.ByLine)
                        Case 85
                            Return _Resources(ResourceIndex.ByLineTitle)
                        Case 90
                            Return _Resources(ResourceIndex.City)
                        Case 92
                            Return _Resources(ResourceIndex.SubLocation)
                        Case 95
                            Return _Resources(ResourceIndex.ProvinceState)
                        ' Tags 100 and 101 are adjacent but map to separate entries, 49 and 50.
                        ' Each tag needs its own Case even when its neighbours are listed.
                        Case 100
                            Return _Resources(ResourceIndex.CountryPrimaryLocationCode)
                        Case 101
                            Return _Resources(ResourceIndex.CountryPrimaryLocationName)
                        Case 103
                            Return _Resources(ResourceIndex.OriginalTransmissionReference)
                        Case 105
                            Return _Resources(ResourceIndex.Headline)
                        Case 110
                            Return _Resources(ResourceIndex.Credit)
                        Case 115
                            Return _Resources(ResourceIndex.Source)
                        Case 116
                            Return _Resources(ResourceIndex.CopyrightNotice)
                        Case 118
                            Return _Resources(ResourceIndex.Contact)
                        Case 120
                            Return _Resources(ResourceIndex.CaptionAbstract)
                        Case 122
                            Return _Resources(ResourceIndex.WriterEditor)
                        Case 125
                            Return _Resources(ResourceIndex.RasterizedCaption)
                        Case 130
                            Return _Resources(ResourceIndex.ImageType)
                        Case 131
                            Return _Resources(ResourceIndex.ImageOrientation)
                        Case 135
                            Return _Resources(ResourceIndex.LanguageIdentifier)
                        Case 150
                            Return _Resources(ResourceIndex.AudioType)
                        Case 151
                            Return _Resources(ResourceIndex.AudioSamplingRate)
                        Case 152
                            Return _Resources(ResourceIndex.AudioSamplingResolution)
                        Case 153
                            Return _Resources(ResourceIndex.AudioDuration)
                        Case 154
                            Return _Resources(ResourceIndex.AudioOutcue)
                        ' Tags 200 to 202 are the highest Application tags listed. Any larger tag
                        ' in this record falls to Case Else.
                        Case 200
                            Return _Resources(ResourceIndex.ObjectPreviewFileFormat)
                        Case 201
                            Return _Resources(ResourceIndex.ObjectPreviewFileVersion)
                        Case 202
                            Return _Resources(ResourceIndex.ObjectPreviewData)
                        ' An Application tag that is not listed, for example 1, 2 or 6, returns
                        ' the hex code built from the record and tag.
                        Case Else
                            Return xHexTag()
                    End Select
                ' NewsPhoto tags use entries 71 through 96. The order of these enum values follows
                ' the ascending tag numbers of this block.
                Case IPTCRecord.NewsPhoto
                    Select Case Tag
                        Case 0
                            Return _Resources(ResourceIndex.NewsPhotoVersion)
                        Case 10
                            Return _Resources(ResourceIndex.PictureNumber)
                        Case 20
                            Return _Resources(ResourceIndex.ImageWidth)
                        Case 30
                            Return _Resources(ResourceIndex.ImageHeight)
                        Case 40
                            Return _Resources(ResourceIndex.PixelWidth)
                        Case 50
                            Return _Resources(ResourceIndex.PixelHeight)
                        Case 55
                            Return _Resources(ResourceIndex.SupplementalType)
                        Case 60
                            Return _Resources(ResourceIndex.ColorRepresentation)
                        ' Tags 64, 65 and 66 are consecutive and each has its own entry, 79, 80
                        ' and 81.
                        Case 64
                            Return _Resources(ResourceIndex.InterchangeColorSpace)
                        Case 65
                            Return _Resources(ResourceIndex.ColorSequence)
                        Case 66
                            Return _Resources(ResourceIndex.ICCProfile)
                        Case 70
                            Return _Resources(ResourceIndex.ColorCalibrationMatrix)
                        Case 80
                            Return _Resources(ResourceIndex.LookUpTable)
                        Case 84
                            Return _Resources(ResourceIndex.NumIndexEntries)
                        Case 85
                            Return _Resources(ResourceIndex.ColorPalette)
                        Case 86
                            Return _Resources(ResourceIndex.BitsPerSample)
                        Case 90
                            Return _Resources(ResourceIndex.SampleStructure)
                        Case 100
                            Return _Resources(ResourceIndex.ScanningDirection)
                        Case 102
                            Return _Resources(ResourceIndex.ImageRotation)
                        Case 110
                            Return _Resources(ResourceIndex.DataCompressionMethod)
                        Case 120
                            Return _Resources(ResourceIndex.QuantizationMethod)
                        Case 125
                            Return _Resources(ResourceIndex.EndPoints)
                        Case 130
                            Return _Resources(ResourceIndex.ExcursionTolerance)
                        Case 135
                            Return _Resources(ResourceIndex.BitsPerComponent)
                        Case 140
                            Return _Resources(ResourceIndex.MaximumDensityRange)
                        Case 145
                            Return _Resources(ResourceIndex.GammaCompensatedValue)
                        Case Else
                            Return xHexTag()
                    End Select
                ' PreObject tags use entries 97 through 101. Only five tags are named; every other
                ' tag gets the hex code.
                Case IPTCRecord.PreObject
                    Select Case Tag
                        Case 0
                            Return _Resources(ResourceIndex.PreObjectVersion)
                        Case 10
                            Return _Resources(ResourceIndex.SizeMode)
                        Case 20
                            Return _Resources(ResourceIndex.MaxSubFileSize)
                        Case 90
                            Return _Resources(ResourceIndex.ObjectSizeAnnounced)
                        Case 95
                            Return _Resources(ResourceIndex.MaximumObjectSize)
                        Case Else
                            Return xHexTag()
                    End Select
                ' Object has just two named tags, 0 and 10, at entries 102 and 103.
                Case IPTCRecord.Object
                    Select Case Tag
                        Case 0
                            Return _Resources(ResourceIndex.ObjectVersion)
                        Case 10
                            Return _Resources(ResourceIndex.SubFile)
                        Case Else
                            Return xHexTag()
                    End Select
                ' PostObject holds the last entries, 104 and 105. The table needs at least 106
                ' entries before every listed tag can resolve to a name.
                Case IPTCRecord.PostObject
                    Select Case Tag
                        Case 0
                            Return _Resources(ResourceIndex.PostObjectVersion)
                        Case 10
                            Return _Resources(ResourceIndex.ConfirmedObjectSize)
                        Case Else
                            Return xHexTag()
                    End Select
                ' A Section value that is none of the six records gets the hex code, whatever the
                ' tag is. The code still includes the tag bytes, so two unknown tags in the same
                ' record stay distinct.
                Case Else
                    Return xHexTag()
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Formats the record and tag as two uppercase hex digits each. Both are Bytes, so the result
    ''' is always four characters. For example, record value 2 and tag 25 give "0219".
    ''' </summary>
    Public Function xHexTag() As String
        ' The narrowing to Byte is what lets "X2" produce exactly two digits for the record.
        Dim bSection As Byte = Section
        ' The record digits come first and both halves have a fixed width. Because of that,
        ' comparing two codes as strings orders them by record first and then by tag.
        Return bSection.ToString("X2") + Tag.ToString("X2")
    End Function

    ''' <summary>
    ''' Gives the same code without an instance, for tags that have no object yet. Keep its format
    ''' in step with the instance version so both spellings of a tag match.
    ''' </summary>
    Public Shared Function xHexTag(Section As IPTCRecord, Tag As Byte) As String
        ' Inside this shared overload the parameter Section hides the instance property of the
        ' same name. The narrowing and format match the instance version, so calling
        ' IPTCTag.xHexTag on a tag's own record and tag gives the same string as that tag's
        ' xHexTag().
        Dim bSection As Byte = Section
        Return bSection.ToString("X2") + Tag.ToString("X2")
    End Function

    ''' <summary>
    ''' Returns the stored size of the tag: fixed overhead plus value bytes. mv_Value must be set
    ''' before this is called, because reading Count on Nothing throws.
    ''' </summary>
    Public Function Length() As Integer
        ' ExtendedLength chooses the size rule. Zero selects the short form; any other value takes
        ' the extended branch and also acts as the unit the value length is rounded to.
        Select Case ExtendedLength
            Case 0
                ' Short form adds 5 fixed bytes. For example, a 10-byte value gives 15.
                Return 5 + mv_Value.Count
            ' A value shorter than ExtendedLength rounds to no value bytes at all. For example, 3
            ' value bytes with ExtendedLength 4 give 7 + (3 \ 4) * 4 = 7 + 0 = 7.
            Case Else
                ' Integer division rounds the count down to a whole multiple of ExtendedLength
                ' before 7 fixed bytes are added. For example, with 10 value bytes and
                ' ExtendedLength 4, the result is 7 + 2 * 4 = 15. The Case 0 branch above keeps
                ' the divisor from ever being zero here.
                Return 7 + (mv_Value.Count \ ExtendedLength) * ExtendedLength
        End Select
    End Function
End Class
