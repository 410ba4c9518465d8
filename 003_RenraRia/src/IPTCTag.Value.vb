Imports System.ComponentModel
Imports RenraRia.Localization

Partial Public Class IPTCTag
    Implements ILocalizationResource

    ''' <summary>
    ''' Reads and writes the field content held in mv_Value, choosing a conversion by Section and
    ''' then by Tag, so both must be set before the property is used. The getter turns fixed numeric
    ''' fields into numbers and returns the raw mv_Value for the rest. The setter passes the value
    ''' to a typed helper with per-tag arguments and then marks the tag Dirty. Tags written through
    ''' SetShortValue are read back with getUShort, and those written through SetByteValue with
    ''' getByte.
    ''' </summary>
    Public Property Value() As Object
        Get
            ' Only Envelope, Application and NewsPhoto are decoded. Object, PreObject, PostObject
            ' and any other record fall to the outer Case Else and return mv_Value itself.
            Select Case Section
                Case IPTCRecord.Envelope
                    ' Tag is converted to IPTCEnvelopeTag once here. The other records compare Tag
                    ' with their enum members directly, which matches on the same number.
                    Dim eTag As IPTCEnvelopeTag = CType(Tag, IPTCEnvelopeTag)
                    Select Case eTag
                        Case IPTCEnvelopeTag.Version
                            ' The Count guard requires at least two bytes before getUShort(0) is
                            ' called. With fewer, no Return runs and the getter falls through to
                            ' Return Nothing. For example, a Version holding one byte reads as
                            ' Nothing, not 0.
                            If mv_Value.Count >= 2 Then Return mv_Value.getUShort(0)
                        Case IPTCEnvelopeTag.FileFormat
                            If mv_Value.Count >= 2 Then Return mv_Value.getUShort(0)
                        Case IPTCEnvelopeTag.FileVersion
                            If mv_Value.Count >= 2 Then Return mv_Value.getUShort(0)
                        Case IPTCEnvelopeTag.DateSent
                            ' Date fields use GetDateValue and time fields use GetDateTimeValue,
                            ' matching SetDateValue and SetTimeValue in the setter. The conversion
                            ' itself happens inside those helpers.
                            Return GetDateValue()
                        Case IPTCEnvelopeTag.TimeSent
                            Return GetDateTimeValue()
                        Case IPTCEnvelopeTag.ARMIdentifier
                            If mv_Value.Count >= 2 Then Return mv_Value.getUShort(0)
                        Case IPTCEnvelopeTag.ARMVersion
                            If mv_Value.Count >= 2 Then Return mv_Value.getUShort(0)
                        Case Else
                            ' Envelope tags without a numeric or date form, such as Destination or
                            ' ProductID, are returned as the undecoded mv_Value.
                            Return mv_Value
                    End Select
                Case IPTCRecord.Application
                    Select Case Tag
                        Case IPTCApplicationTag.Version
                            If mv_Value.Count >= 2 Then Return mv_Value.getUShort(0)
                        Case IPTCApplicationTag.Urgency
                            ' Urgency is held as one character. The first byte is turned into a
                            ' character with Chr and parsed with Val, so if that byte is the code
                            ' of "7" the result is 7 as a Double. A byte that is not a digit gives
                            ' 0 from Val, and an empty value gives Nothing.
                            If mv_Value.Count > 0 Then Return Val(Chr(mv_Value.getByte(0)))
                        Case IPTCApplicationTag.ReleaseDate
                            Return GetDateValue()
                        Case IPTCApplicationTag.ReleaseTime
                            Return GetDateTimeValue()
                        Case IPTCApplicationTag.ExpirationDate
                            Return GetDateValue()
                        Case IPTCApplicationTag.ExpirationTime
                            Return GetDateTimeValue()
                        Case IPTCApplicationTag.ReferenceDate
                            Return GetDateValue()
                        Case IPTCApplicationTag.DateCreated
                            Return GetDateValue()
                        Case IPTCApplicationTag.TimeCreated
                            Return GetDateTimeValue()
                        Case IPTCApplicationTag.DigitalCreationDate
                            Return GetDateValue()
                        Case IPTCApplicationTag.DigitalCreationTime
                            Return GetDateTimeValue()
                        Case IPTCApplicationTag.ObjectPreviewFileFormat
                            ' ObjectPreviewFileFormat and ObjectPreviewFileVersion are read as
                            ' two-byte numbers, matching SetShortValue(value, 0) in the setter.
                            If mv_Value.Count >= 2 Then Return mv_Value.getUShort(0)
                        Case IPTCApplicationTag.ObjectPreviewFileVersion
                            If mv_Value.Count >= 2 Then Return mv_Value.getUShort(0)
                        Case Else
                            ' Text fields such as Keywords, Headline or CaptionAbstract come back
                            ' as the undecoded mv_Value.
                            Return mv_Value
                    End Select
                Case IPTCRecord.NewsPhoto
                    Select Case Tag
                        Case IPTCNewsPhotoTag.Version
                            If mv_Value.Count >= 2 Then Return mv_Value.getUShort(0)
                        Case IPTCNewsPhotoTag.ImageWidth
                            If mv_Value.Count >= 2 Then Return mv_Value.getUShort(0)
                        Case IPTCNewsPhotoTag.ImageHeight
                            If mv_Value.Count >= 2 Then Return mv_Value.getUShort(0)
                        Case IPTCNewsPhotoTag.PixelWidth
                            If mv_Value.Count >= 2 Then Return mv_Value.getUShort(0)
                        Case IPTCNewsPhotoTag.PixelHeight
                            If mv_Value.Count >= 2 Then Return mv_Value.getUShort(0)
                        ' One-byte fields behave differently from two-byte fields on short input.
                        ' An empty value returns 0 here, while a two-byte field with fewer than
                        ' two bytes returns Nothing.
                        Case IPTCNewsPhotoTag.SupplementalType
                            If mv_Value.Count >= 1 Then Return mv_Value.getByte(0)
                            Return 0
                        Case IPTCNewsPhotoTag.ColorRepresentation
                            ' This is the same two-byte rule written as a block If. With fewer
                            ' than two bytes it also ends at Return Nothing.
                            If mv_Value.Count >= 2 Then
                                Return mv_Value.getUShort(0)
                            End If
                        Case IPTCNewsPhotoTag.InterchangeColorSpace
                            If mv_Value.Count >= 1 Then Return mv_Value.getByte(0)
                            Return 0
                        Case IPTCNewsPhotoTag.ColorSequence
                            If mv_Value.Count >= 1 Then Return mv_Value.getByte(0)
                            Return 0
                        Case IPTCNewsPhotoTag.NumIndexEntries
                            If mv_Value.Count >= 2 Then Return mv_Value.getUShort(0)
                        Case IPTCNewsPhotoTag.BitsPerSample
                            If mv_Value.Count >= 1 Then Return mv_Value.getByte(0)
                            Return 0
                        Case IPTCNewsPhotoTag.SampleStructure
                            If mv_Value.Count >= 1 Then Return mv_Value.getByte(0)
                            Return 0
                        Case IPTCNewsPhotoTag.ScanningDirection
                            If mv_Value.Count >= 1 Then Return mv_Value.getByte(0)
                            Return 0
                        Case IPTCNewsPhotoTag.ImageRotation
                            If mv_Value.Count >= 1 Then Return mv_Value.getByte(0)
                            Return 0
                        Case IPTCNewsPhotoTag.QuantizationMethod
                            If mv_Value.Count >= 1 Then Return mv_Value.getByte(0)
                            Return 0
                        Case IPTCNewsPhotoTag.ExcursionTolerance
                            If mv_Value.Count >= 1 Then Return mv_Value.getByte(0)
                            Return 0
                        Case IPTCNewsPhotoTag.BitsPerComponent
                            If mv_Value.Count >= 1 Then Return mv_Value.getByte(0)
                            Return 0
                        Case IPTCNewsPhotoTag.MaximumDensityRange
                            If mv_Value.Count >= 2 Then Return mv_Value.getUShort(0)
                        Case IPTCNewsPhotoTag.GammaCompensatedValue
                            If mv_Value.Count >= 2 Then Return mv_Value.getUShort(0)
                        ' NewsPhoto tags not listed above, such as PictureNumber, ICCProfile or
                        ' LookupTable, return the raw mv_Value.
                        Case Else
                            Return mv_Value
                    End Select
                ' This covers Object, PreObject and PostObject, which the setter stores with
                ' SetStringValue(value, -1, Nothing, Nothing).
                Case Else
                    Return mv_Value
            End Select

            ' Reached only when a two-byte Count guard or the Urgency guard fails, because every
            ' other branch returns. Callers must therefore expect Nothing as well as a number for
            ' those tags.
            Return Nothing
        End Get
        Set(value As Object)
            ' Static locals keep their value between calls and are initialised once per instance,
            ' on the first Set. LockVal holds the ten digit characters and is passed as the third
            ' SetStringValue argument for several short fields.
            Static LockVal As String = "0123456789"
            ' LockVal2 is LockVal followed by ChrW(44) and ChrW(255), twelve characters in all.
            ' Because it is built from LockVal, editing the LockVal literal also changes LockVal2.
            Static LockVal2 As String = LockVal & ChrW(44) & ChrW(255)

            ' Dispatch uses the current Section and Tag, so they must be set first. Create does
            ' this by assigning Section and Tag before Value.
            Select Case Section
                Case IPTCRecord.Envelope
                    Select Case Tag
                        Case IPTCEnvelopeTag.Version
                            ' Version passes 4 as the second SetShortValue argument, as
                            ' Application Version does. Every other SetShortValue call in this
                            ' setter passes 0.
                            SetShortValue(value, 4)
                        Case IPTCEnvelopeTag.Destination
                            ' The second SetStringValue argument is set per tag: 1024 here, 10 for
                            ' ServiceIdentifier and 32 for ProductID. Each Case carries its own
                            ' number, so one tag's number can be changed without touching the
                            ' others.
                            SetStringValue(value, 1024, Nothing, Nothing)
                        Case IPTCEnvelopeTag.FileFormat
                            SetShortValue(value, 0)
                        Case IPTCEnvelopeTag.FileVersion
                            SetShortValue(value, 0)
                        Case IPTCEnvelopeTag.ServiceIdentifier
                            SetStringValue(value, 10, Nothing, Nothing)
                        Case IPTCEnvelopeTag.EnvelopeNumber
                            ' EnvelopeNumber passes 8 with LockVal2, as ReferenceNumber does.
                            ' AudioSamplingRate and AudioDuration pass 6 with LockVal2.
                            SetStringValue(value, 8, LockVal2, Nothing)
                        Case IPTCEnvelopeTag.ProductID
                            SetStringValue(value, 32, Nothing, Nothing)
                        Case IPTCEnvelopeTag.EnvelopePriority
                            ' EnvelopePriority passes 1 with LockVal, as Urgency does. The getter
                            ' reads Urgency back through Val on its first byte.
                            SetStringValue(value, 1, LockVal, Nothing)
                        Case IPTCEnvelopeTag.DateSent
                            SetDateValue(value)
                        Case IPTCEnvelopeTag.TimeSent
                            SetTimeValue(value)
                        Case IPTCEnvelopeTag.CodedCharacterSet
                            SetStringValue(value, 32, Nothing, Nothing)
                        Case IPTCEnvelopeTag.UniqueObjectName
                            SetStringValue(value, 32, Nothing, Nothing)
                        Case IPTCEnvelopeTag.ARMIdentifier
                            SetShortValue(value, 0)
                        Case IPTCEnvelopeTag.ARMVersion
                            SetShortValue(value, 0)
                    End Select
                Case IPTCRecord.Application
                    Select Case Tag
                        Case IPTCApplicationTag.Version
                            SetShortValue(value, 4)
                        Case IPTCApplicationTag.ObjectTypeReference
                        Case IPTCApplicationTag.ObjectAttributeReference
                            ' -1 is passed as the second argument here instead of a fixed number.
                            ' The same applies to ICCProfile, ColorCalibrationMatrix, LookupTable
                            ' and ColorPalette, and to every Object, PreObject, PostObject or
                            ' unlisted record.
                            SetStringValue(value, -1, Nothing, Nothing)
                        Case IPTCApplicationTag.ObjectName
                            SetStringValue(value, 64, Nothing, Nothing)
                        Case IPTCApplicationTag.EditState
                            SetStringValue(value, 64, Nothing, Nothing)
                        Case IPTCApplicationTag.EditorialUpdate
                            ' EditorialUpdate, ActionAdvised and AudioSamplingResolution each pass
                            ' 2 with LockVal, the two-character counterparts of Urgency's 1 with
                            ' LockVal.
                            SetStringValue(value, 2, LockVal, Nothing)
                        Case IPTCApplicationTag.Urgency
                            SetStringValue(value, 1, LockVal, Nothing)
                        Case IPTCApplicationTag.SubjectReference
                            SetStringValue(value, 236, Nothing, Nothing)
                        Case IPTCApplicationTag.Category
                            SetStringValue(value, 3, Nothing, Nothing)
                        Case IPTCApplicationTag.SupplementalCategories
                            SetStringValue(value, 64, Nothing, Nothing)
                        Case IPTCApplicationTag.FixtureIdentifier
                            SetStringValue(value, 32, Nothing, Nothing)
                        Case IPTCApplicationTag.Keywords
                            SetStringValue(value, 64, Nothing, Nothing)
                        Case IPTCApplicationTag.ContentLocationCode
                            SetStringValue(value, 3, Nothing, Nothing)
                        Case IPTCApplicationTag.ContentLocationName
                            SetStringValue(value, 64, Nothing, Nothing)
                        Case IPTCApplicationTag.ReleaseDate
                            SetDateValue(value)
                        Case IPTCApplicationTag.ReleaseTime
                            SetTimeValue(value)
                        Case IPTCApplicationTag.ExpirationDate
                            SetDateValue(value)
                        Case IPTCApplicationTag.ExpirationTime
                            SetTimeValue(value)
                        Case IPTCApplicationTag.SpecialInstructions
                            SetStringValue(value, 256, Nothing, Nothing)
                        Case IPTCApplicationTag.ActionAdvised
                            SetStringValue(value, 2, LockVal, Nothing)
                        Case IPTCApplicationTag.ReferenceService
                            SetStringValue(value, 10, Nothing, Nothing)
                        Case IPTCApplicationTag.ReferenceDate
                            SetDateValue(value)
                        Case IPTCApplicationTag.ReferenceNumber
                            SetStringValue(value, 8, LockVal2, Nothing)
                        Case IPTCApplicationTag.DateCreated
                            SetDateValue(value)
                        Case IPTCApplicationTag.TimeCreated
                            SetTimeValue(value)
                        Case IPTCApplicationTag.DigitalCreationDate
                            SetDateValue(value)
                        Case IPTCApplicationTag.DigitalCreationTime
                            SetTimeValue(value)
                        Case IPTCApplicationTag.OriginatingProgram
                            SetStringValue(value, 32, Nothing, Nothing)
                        Case IPTCApplicationTag.ProgramVersion
                            SetStringValue(value, 10, Nothing, Nothing)
                        Case IPTCApplicationTag.ObjectCycle
                            SetStringValue(value, 1, "", Nothing)
                        Case IPTCApplicationTag.Byline
                            SetStringValue(value, 32, Nothing, Nothing)
                        Case IPTCApplicationTag.BylineTitle
                            SetStringValue(value, 32, Nothing, Nothing)
                        Case IPTCApplicationTag.City
                            SetStringValue(value, 32, Nothing, Nothing)
                        Case IPTCApplicationTag.SubLocation
                            SetStringValue(value, 32, Nothing, Nothing)
                        Case IPTCApplicationTag.ProvinceState
                            SetStringValue(value, 32, Nothing, Nothing)
                        Case IPTCApplicationTag.CountryPrimaryLocationCode
                            SetStringValue(value, 3, Nothing, Nothing)
                        Case IPTCApplicationTag.CountryPrimaryLocationName
                            SetStringValue(value, 64, Nothing, Nothing)
                        Case IPTCApplicationTag.OriginalTransmissionReference
                            SetStringValue(value, 32, Nothing, Nothing)
                        Case IPTCApplicationTag.Headline
                            SetStringValue(value, 256, Nothing, Nothing)
                        Case IPTCApplicationTag.Credit
                            SetStringValue(value, 32, Nothing, Nothing)
                        Case IPTCApplicationTag.Source
                            SetStringValue(value, 32, Nothing, Nothing)
                        Case IPTCApplicationTag.CopyrightNotice
                            SetStringValue(value, 128, Nothing, Nothing)
                        Case IPTCApplicationTag.Contact
                            SetStringValue(value, 128, Nothing, Nothing)
                        Case IPTCApplicationTag.CaptionAbstract
                            ' CaptionAbstract passes 2000, RasterizedCaption passes 7360 and
                            ' ObjectPreviewData passes 256000, the largest numbers given to
                            ' SetStringValue in this setter.
                            SetStringValue(value, 2000, Nothing, Nothing)
                        Case IPTCApplicationTag.WriterEditor
                            SetStringValue(value, 32, Nothing, Nothing)
                        Case IPTCApplicationTag.RasterizedCaption
                            SetStringValue(value, 7360, Nothing, Nothing)
                        Case IPTCApplicationTag.ImageType
                            SetStringValue(value, 2, Nothing, Nothing)
                        Case IPTCApplicationTag.ImageOrientation
                            SetStringValue(value, 1, "", Nothing)
                        Case IPTCApplicationTag.LanguageIdentifier
                            SetStringValue(value, 3, Nothing, Nothing)
                        Case IPTCApplicationTag.AudioType
                            SetStringValue(value, 2, Nothing, Nothing)
                        Case IPTCApplicationTag.AudioSamplingRate
                            SetStringValue(value, 6, LockVal2, Nothing)
                        Case IPTCApplicationTag.AudioSamplingResolution
                            SetStringValue(value, 2, LockVal, Nothing)
                        Case IPTCApplicationTag.AudioDuration
                            SetStringValue(value, 6, LockVal2, Nothing)
                        Case IPTCApplicationTag.AudioOutcue
                            SetStringValue(value, 64, Nothing, Nothing)
                        Case IPTCApplicationTag.ObjectPreviewFileFormat
                            SetShortValue(value, 0)
                        Case IPTCApplicationTag.ObjectPreviewFileVersion
                            SetShortValue(value, 0)
                        Case IPTCApplicationTag.ObjectPreviewData
                            SetStringValue(value, 256000, Nothing, Nothing)
                    End Select
                ' NewsPhoto uses SetShortValue for the fields the getter reads with getUShort and
                ' SetByteValue for those it reads with getByte. A tag moved from one helper to the
                ' other must be moved in the getter as well.
                Case IPTCRecord.NewsPhoto
                    Select Case Tag
                        Case IPTCNewsPhotoTag.Version
                            SetShortValue(value, 0)
                        Case IPTCNewsPhotoTag.PictureNumber
                            SetStringValue(value, 16, Nothing, Nothing)
                        Case IPTCNewsPhotoTag.ImageWidth
                            SetShortValue(value, 0)
                        Case IPTCNewsPhotoTag.ImageHeight
                            SetShortValue(value, 0)
                        Case IPTCNewsPhotoTag.PixelWidth
                            SetShortValue(value, 0)
                        Case IPTCNewsPhotoTag.PixelHeight
                            SetShortValue(value, 0)
                        Case IPTCNewsPhotoTag.SupplementalType
                            ' Every one-byte NewsPhoto field calls SetByteValue with 0 as its
                            ' second argument.
                            SetByteValue(value, 0)
                        Case IPTCNewsPhotoTag.ColorRepresentation
                            SetShortValue(value, 0)
                        Case IPTCNewsPhotoTag.InterchangeColorSpace
                            SetByteValue(value, 0)
                        Case IPTCNewsPhotoTag.ColorSequence
                            SetByteValue(value, 0)
                        Case IPTCNewsPhotoTag.ICCProfile
                            SetStringValue(value, -1, Nothing, Nothing)
                        Case IPTCNewsPhotoTag.ColorCalibrationMatrix
                            SetStringValue(value, -1, Nothing, Nothing)
                        Case IPTCNewsPhotoTag.LookupTable
                            SetStringValue(value, -1, Nothing, Nothing)
                        Case IPTCNewsPhotoTag.NumIndexEntries
                            SetShortValue(value, 0)
                        Case IPTCNewsPhotoTag.ColorPalette
                            SetStringValue(value, -1, Nothing, Nothing)
                        Case IPTCNewsPhotoTag.BitsPerSample
                            SetByteValue(value, 0)
                        Case IPTCNewsPhotoTag.SampleStructure
                            SetByteValue(value, 0)
                        Case IPTCNewsPhotoTag.ScanningDirection
                            SetByteValue(value, 0)
                        Case IPTCNewsPhotoTag.ImageRotation
                            SetByteValue(value, 0)
                        Case IPTCNewsPhotoTag.DataCompressionMethod
                        Case IPTCNewsPhotoTag.QuantizationMethod
                            SetByteValue(value, 0)
                        Case IPTCNewsPhotoTag.EndPoints
                        Case IPTCNewsPhotoTag.ExcursionTolerance
                            SetByteValue(value, 0)
                        Case IPTCNewsPhotoTag.BitsPerComponent
                            SetByteValue(value, 0)
                        Case IPTCNewsPhotoTag.MaximumDensityRange
                            SetShortValue(value, 0)
                        Case IPTCNewsPhotoTag.GammaCompensatedValue
                            SetShortValue(value, 0)
                    End Select
                ' These records have no per-tag handling. Any tag in them goes through
                ' SetStringValue with -1.
                Case IPTCRecord.PreObject, IPTCRecord.[Object], IPTCRecord.PostObject
                    SetStringValue(value, -1, Nothing, Nothing)
                ' Any other record value gets the same call, so a Section outside the known
                ' records still stores the value.
                Case Else
                    SetStringValue(value, -1, Nothing, Nothing)
            End Select

            ' This runs after every branch, including a Tag in Envelope, Application or NewsPhoto
            ' that has no matching Case. Each assignment to Value, including the one Create makes,
            ' therefore marks the tag Dirty.
            Dirty = True
        End Set
    End Property

End Class
