' Represents one batch step that moves a single XMP property between XMP and the Exif or IPTC
' fields mapped to it, or deletes it. Assigning the XMP property name looks it up in a fixed table
' and fills the shared XMPParam with the metadata kinds, IPTC tags and Exif tags that belong to
' it. It then assigns each Exif tag its IFD. The Action sets the direction, and the Read and Write
' query functions answer from Action together with what the mapping filled in. Load and Save turn
' the item into a pipe-separated line and back, and the colour members give every item of this
' type one fixed look in a list.
#Region "Imports"

Imports IxteRio
Imports RenraRia.Dialog.Routinen.ListBasics
Imports RenraRia.Picture

#End Region ' Imports

Namespace Batch

''' <summary>
''' Implements BatchListItem for the batch pipeline and ColorListItem for its list display; all
''' behaviour runs through the single _Param instance.
''' </summary>
Public Class TransferXMP : Implements BatchListItem, ColorListItem

#Region "Private Variablen"

    ''' <summary>
    ''' Holds all of the item's state: name, action, metadata kinds and tag lists. It is created
    ''' once with the item and never replaced, which is why repeated XMP assignments add up instead
    ''' of starting over.
    ''' </summary>
    Private _Param As New XMPParam

    Private _Index As Integer

#End Region ' Private Variablen

#Region "Public Properties"

    ''' <summary>
    ''' The getter returns the name exactly as last assigned. The setter configures the item, so it
    ''' must be assigned, directly or through Load, before the query functions give answers based on
    ''' a mapping.
    ''' </summary>
    Public Property XMP As String
        Get
            Return _Param.XMPString
        End Get
        Set(value As String)
            ' The name is stored before matching, so Save writes back the caller's spelling, not
            ' the lowercased form.
            _Param.XMPString = value
            ' Both sides are lowercased, so matching ignores case: "DC:Creator" and "dc:creator"
            ' take the same branch. A Nothing value throws here because ToLower is called on it.
            ' Tags are appended to the lists already in _Param and nothing is cleared first, so
            ' assigning a second name adds its tags to those of the first.
            Select Case value.ToLower
                ' Most branches follow one pattern: add each metadata kind touched, then the IPTC
                ' and/or Exif tags the XMP name maps to. One XMP name can feed several targets;
                ' this one fills an IPTC tag and an Exif tag.
                Case "image:Title".ToLower ' iptc:25 keywords
                    _Param.Types.Add(MetaType.IPTC)
                    _Param.IPTCTags.Add(IPTCApplicationTag.Keywords) ' 08/2023
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.XPKeyWord}) '09/2023

                ' Creator fans out to three targets: the IPTC byline and two Exif tags.
                Case "dc:creator".ToLower
                    _Param.Types.Add(MetaType.IPTC)
                    _Param.IPTCTags.Add(IPTCApplicationTag.Byline)
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.Artist})
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.XPAuthor})

                Case "image:width".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.ImageWidth})
                Case "image:height".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.ImageLength})
                Case "image:Orientation".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.Orientation})
                Case "image:ResUnit".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.ResolutionUnit})
                Case "image:Xresolution".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.XResolution})
                Case "image:Yresolution".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.YResolution})
                Case "image:YCbCrPositioning".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.YCbCrPositioning})
                Case "image:PlanarConfig".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.PlanarConfiguration})
                Case "image:SamplesPerPixel".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.SamplesPerPixel})
                Case "image:PhotometricInt".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.PhotometricInterpretation})
                Case "image:Compression".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.Compression})
                Case "image:BitsPerSample".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.BitsPerSample})
                Case "image:PrimaryChromaticities".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.PrimaryChromaticities})
                Case "image:Make".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.Make})
                Case "image:Model".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.Model})
                Case "image:ReferenceBlackWhite".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.ReferenceBlackWhite})
                Case "image:WhitePoint".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.WhitePoint})
                Case "image:YcbCrCoefficients".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.YcbCrCoefficients})
                Case "image:YcbCrSubSampling".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.YCbCrSubSampling})
                Case "dc:rights".ToLower
                    _Param.Types.Add(MetaType.IPTC)
                    _Param.IPTCTags.Add(IPTCApplicationTag.CopyrightNotice)
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.Copyright, .ArrayPos = 0})
                Case "dc:rights0".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.Copyright, .ArrayPos = 1})
                Case "dc:description".ToLower
                    _Param.Types.Add(MetaType.IPTC)
                    _Param.IPTCTags.Add(IPTCApplicationTag.CaptionAbstract)
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.ImageDescription})
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.XPTheme})
                Case "xmp:rating".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.Rating})
                Case "xmp:RatingPercent".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.RatingPercent})
                ' This name maps to two Exif comment tags and to no IPTC tag, so IPTCRead and
                ' IPTCWrite answer False for it.
                Case "xmp:description".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.UserComment})
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.XPComment})
                Case "iptc:Headline".ToLower 'ver 005
                    _Param.Types.Add(MetaType.IPTC)
                    _Param.IPTCTags.Add(IPTCApplicationTag.Headline)
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.XPTitle})
                Case "photoshop:SourceTransmission".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.ImageNumber})
                ' A Case with two names maps alternative XMP spellings onto one Exif tag.
                Case "aux:Lens".ToLower, "exifEX:LensSpecification".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.LensSpecification})
                Case "aux:SerialNumber".ToLower, "exifEX:LensModel".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.LensModel})
                Case "aux:BodySerialNumber".ToLower, "exifEX:BodySerialNumber".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.BodySerialNumber})
                Case "exifEX:LensMake".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.LensMake})
                Case "exifEX:FlashEnergy".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.FlashEnergy})
                Case "exifEX:SubjectDistance".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.SubjectDistance})
                Case "exifEX:CameraOwnerName".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.CameraOwnerName})
                Case "exifEX:FlashpixVersion".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.FlashPixVersion})
                Case "exif:ExifVersion".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.ExifVersion})
                Case "exif:Flash".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.Flash})
                    ' Flash is the only branch that sets MultiXMP and gives XMPList five empty
                    ' slots; how those slots are used is up to the code that reads XMPParam.
                    _Param.MultiXMP = True
                    _Param.XMPList = New String() {"", "", "", "", ""}
                Case "exif:DateTimeOriginal".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.DateTimeOriginal})
                Case "exif:DateTimeDigitized".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.DateTimeDigitized})
                Case "exif:MeteringMode".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.MeteringMode})
                Case "exif:ISOSpeedRatings".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.ISOSpeedRatings})
                ' PhotographicSensitivity maps to the same Exif tag as ISOSpeedRatings, so either
                ' XMP name ends up in one Exif field.
                Case "exif:PhotographicSensitivity".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.ISOSpeedRatings})
                Case "exif:ISOSpeedLatitudeyyy".ToLower, "exifEX:ISOSpeedLatitudeyyy".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.ISOSpeedLatitudeyyy})
                Case "exif:ISOSpeedLatitudezzz".ToLower, "exifEX:ISOSpeedLatitudezzz".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.ISOSpeedLatitudezzz})
                Case "exif:ISOSpeed".ToLower, "exifEX:ISOSpeed".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.ISOSpeed})
                Case "exif:StandardOutputSensitivity".ToLower, "msprop:StandardOutputSensitivity".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.StandardOutputSensitivity})
                Case "exif:RecommendedExposureIndex".ToLower, "msprop:RecommendedExposureIndex".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.RecommendedExposureIndex})
                ' GPS branches add both the EXIF and the GPS kind. The GPS kind is what makes the
                ' loop after the Select place every Exif tag of this item in the GPS IFD.
                Case "exif:GPSVersionID".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.Types.Add(MetaType.GPS)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.VersionID})
                Case "exif:GPSInteroperabilityVersion".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.Types.Add(MetaType.GPS)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.InterOperabilityVersion})
                Case "exif:GPSAltitudeRef".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.Types.Add(MetaType.GPS)
                    ' GPS tags are cast to ExifTag so they fit the single ExifTags list; the
                    ' numeric value is kept, and the IFD set after the Select tells the two
                    ' numbering schemes apart.
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = CType(GPSTag.AltitudeRef, ExifTag)})
                Case "exif:GPSAltitude".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.Types.Add(MetaType.GPS)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = CType(GPSTag.Altitude, ExifTag)})
                Case "exif:GPSLatitude".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.Types.Add(MetaType.GPS)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = CType(GPSTag.Latitude, ExifTag)})
                Case ""
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.Types.Add(MetaType.GPS)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = CType(GPSTag.Longitude, ExifTag)})
                Case ""
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.Types.Add(MetaType.GPS)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = CType(GPSTag.TimeStamp, ExifTag)})
                Case "exif:GPSLatitudeRef".ToLower
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.Types.Add(MetaType.GPS)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = CType(GPSTag.LatitudeRef, ExifTag)})
                    ' One XMP name here adds both the latitude and the longitude reference tag.
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = CType(GPSTag.LongitudeRef, ExifTag)})
                ' From here on the branches fill IPTC only, except the Location branch, which also
                ' fills Exif ImageDescription. Several IPTC tags (Sublocation, SubjectReference,
                ' CountryPrimaryLocationCode, Headline) are the target of more than one XMP name,
                ' so those names share one IPTC field.
                Case "Iptc4xmpcore:IntellectualGenre".ToLower '00512
                    _Param.Types.Add(MetaType.IPTC)
                    _Param.IPTCTags.Add(IPTCApplicationTag.BylineTitle)
                Case "Iptc4xmp:intellectualGenre".ToLower '00512
                    _Param.Types.Add(MetaType.IPTC)
                    _Param.IPTCTags.Add(IPTCApplicationTag.WriterEditor)
                Case "xmp:ReleaseDateTime".ToLower '00512
                    _Param.Types.Add(MetaType.IPTC)
                    _Param.IPTCTags.Add(IPTCApplicationTag.Category)
                Case "xmp:ReleaseTimeZone".ToLower '00512
                    _Param.Types.Add(MetaType.IPTC)
                    _Param.IPTCTags.Add(IPTCApplicationTag.City)
                Case "xmp:ExpiryDateTime".ToLower '00512
                    _Param.Types.Add(MetaType.IPTC)
                    _Param.IPTCTags.Add(IPTCApplicationTag.CountryPrimaryLocationName)
                Case "xmp:ExpiryTimeZone".ToLower '00512
                    _Param.Types.Add(MetaType.IPTC)
                    _Param.IPTCTags.Add(IPTCApplicationTag.CountryPrimaryLocationCode)
                Case "photoshop:City".ToLower '00512
                    _Param.Types.Add(MetaType.IPTC)
                    _Param.IPTCTags.Add(IPTCApplicationTag.Sublocation)
                Case "photoshop:Country".ToLower '00512
                    _Param.Types.Add(MetaType.IPTC)
                    _Param.IPTCTags.Add(IPTCApplicationTag.Credit)
                Case "photoshop:CountryCode".ToLower '00512
                    _Param.Types.Add(MetaType.IPTC)
                    ' CountryCode adds two IPTC tags, DateCreated and TimeCreated, for one XMP
                    ' name.
                    _Param.IPTCTags.Add(IPTCApplicationTag.DateCreated)
                    _Param.IPTCTags.Add(IPTCApplicationTag.TimeCreated)
                Case "Iptc4xmpcore:Location".ToLower '00512
                    _Param.Types.Add(MetaType.IPTC)
                    _Param.IPTCTags.Add(IPTCApplicationTag.Headline)
                    _Param.Types.Add(MetaType.EXIF)
                    _Param.ExifTags.Add(New ExifTagInfo With {.Tag = ExifTag.ImageDescription})
                Case "photoshop:State".ToLower '00512
                    _Param.Types.Add(MetaType.IPTC)
                    _Param.IPTCTags.Add(IPTCApplicationTag.SpecialInstructions)
                Case "Iptc4xmpcore:SubLocation".ToLower '00512
                    _Param.Types.Add(MetaType.IPTC)
                    _Param.IPTCTags.Add(IPTCApplicationTag.Source)
                Case "contributor".ToLower '00512
                    _Param.Types.Add(MetaType.IPTC)
                    _Param.IPTCTags.Add(IPTCApplicationTag.ProvinceState)
                Case "Iptc4xmpcore:CreatorContactInfoCiAdrCity".ToLower '00512
                    _Param.Types.Add(MetaType.IPTC)
                    _Param.IPTCTags.Add(IPTCApplicationTag.SupplementalCategories)
                Case "Iptc4xmpcore:CreatorContactInfoCiTelWork".ToLower '00512
                    _Param.Types.Add(MetaType.IPTC)
                    _Param.IPTCTags.Add(IPTCApplicationTag.OriginalTransmissionReference)
                Case "Iptc4xmpcore:CreatorContactInfoCiAdrRegion".ToLower '00512
                    _Param.Types.Add(MetaType.IPTC)
                    _Param.IPTCTags.Add(IPTCApplicationTag.Urgency)
                Case "Iptc4xmpcore:CreatorContactInfoCiAdrExtadr".ToLower '00512
                    _Param.Types.Add(MetaType.IPTC)
                    _Param.IPTCTags.Add(IPTCApplicationTag.ObjectAttributeReference)
                Case "Iptc4xmpcore:CreatorContactInfoCiAdrPcode".ToLower '00512
                    _Param.Types.Add(MetaType.IPTC)
                    _Param.IPTCTags.Add(IPTCApplicationTag.SubjectReference)
                Case "Iptc4xmpcore:CreatorContactInfoCiAdrCtry".ToLower '00512
                    _Param.Types.Add(MetaType.IPTC)
                    _Param.IPTCTags.Add(IPTCApplicationTag.Sublocation)
                Case "Iptc4xmpcore:CreatorContactInfoCiEmailWork".ToLower '00512
                    _Param.Types.Add(MetaType.IPTC)
                    _Param.IPTCTags.Add(IPTCApplicationTag.CountryPrimaryLocationCode)
                Case "Iptc4xmpcore:CreatorContactInfoCiUrlWork".ToLower '00512
                    _Param.Types.Add(MetaType.IPTC)
                    _Param.IPTCTags.Add(IPTCApplicationTag.SubjectReference)
                ' Names not in the table fall back to parsing. The text between the first and
                ' second colon of the original value, not the lowercased copy, is taken as an
                ' ExifTag member name, so "exif:Make" gives ExifTag.Make. Enum.Parse compares
                ' names case-sensitively here.
                Case Else
                    If value.ToLower.StartsWith("") OrElse value.ToLower.StartsWith("") Then
                        Dim iEnum As ExifTag
                        ' A name with no colon raises an index error, and an unknown member name
                        ' raises a parse error. Both are swallowed, so no tag is added for that
                        ' name, and on a fresh item ExifRead and ExifWrite then report False.
                        Try
                            iEnum = DirectCast([Enum].Parse(GetType(ExifTag), value.Split(":")(1)), ExifTag)
                            _Param.Types.Add(MetaType.EXIF)
                            _Param.ExifTags.Add(New ExifTagInfo With {.Tag = iEnum})
                        Catch
                        End Try
                    End If
            End Select
            ' Runs after every branch, including the fallback, and recomputes IFDPos for all Exif
            ' tags collected so far. If the GPS kind is present, every tag goes to the GPS IFD;
            ' otherwise each tag gets the IFD that IFDTag.ParentIFD returns for it.
            For Each item As ExifTagInfo In _Param.ExifTags
                item.IFDPos = If(_Param.Types.Contains(MetaType.GPS), IFDPos.GPSIFD, IFDTag.ParentIFD(item.Tag))
            Next
        End Set
    End Property

    ''' <summary>
    ''' Direction of the transfer, kept in _Param. The XMP setter does not read it, so Action can be
    ''' set before or after the name.
    ''' </summary>
    Public Property Action As XMPAction
        Get
            Return _Param.Action
        End Get
        Set(Value As XMPAction)
            _Param.Action = Value
        End Set
    End Property

#End Region ' Public Properties

#Region "Basic Functions"

    ''' <summary>
    ''' True only when the mapping produced at least one Exif tag and Action is FromXMP; every other
    ''' action, Delete included, gives False.
    ''' </summary>
    Public Function ExifRead() As Boolean Implements BatchListItem.ExifRead
        If _Param.ExifTags.Count <= 0 Then Return False
        Select Case _Param.Action
            Case XMPAction.FromXMP : Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Same test as ExifRead, but for ToXMP.
    ''' </summary>
    Public Function ExifWrite() As Boolean Implements BatchListItem.ExifWrite
        If _Param.ExifTags.Count <= 0 Then Return False
        Select Case _Param.Action
            Case XMPAction.ToXMP : Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' IPTC checks the kind list instead of a tag count. Every branch that adds MetaType.IPTC also
    ''' adds an IPTC tag, so for names from the table both tests agree.
    ''' </summary>
    Public Function IPTCRead() As Boolean Implements BatchListItem.IPTCRead
        If _Param.Types.Contains(MetaType.IPTC) Then
            Select Case _Param.Action
                Case XMPAction.FromXMP : Return True
            End Select
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns the string form of the IPTC tag collection as is; its text depends on that
    ''' collection's ToString.
    ''' </summary>
    Public Function IPTCVariable() As String Implements BatchListItem.IPTCVariable
        Return _Param.IPTCTags.ToString
    End Function

    Public Function IPTCWrite() As Boolean Implements BatchListItem.IPTCWrite
        If _Param.Types.Contains(MetaType.IPTC) Then
            Select Case _Param.Action
                Case XMPAction.ToXMP : Return True
            End Select
        End If
        Return False
    End Function

    ''' <summary>
    ''' Always answers False, whatever the Action or mapping.
    ''' </summary>
    Public Function Write() As Boolean Implements BatchListItem.Write
        Return False
    End Function

    ''' <summary>
    ''' Expects "Y|&lt;action number&gt;|&lt;XMP name&gt;" as written by Save. Only the first three
    ''' fields are used, so an XMP name containing "|" comes back cut off at that character. The
    ''' instance itself is filled and returned; a first field other than "Y", or fewer than three
    ''' fields, returns Nothing without touching _Param.
    ''' </summary>
    Public Function Load(ByVal Text As String) As BatchListItem Implements BatchListItem.Load
        Dim iStrings() As String = Text.Split("|")
        If iStrings.Length >= 3 Then
            If iStrings(0) = "Y" Then
                ' CType from String to the enum goes through a numeric conversion, so the field
                ' must be the number Save writes; a member name such as "ToXMP" makes this throw.
                _Param.Action = CType(iStrings(1), XMPAction)
                ' Assigning through the XMP setter rebuilds the tag mapping. Because the setter
                ' appends, Load belongs on a fresh item.
                XMP = iStrings(2)
                Return Me
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' The inverse of Load: an Action whose integer value is 2 with XMP "dc:creator" gives
    ''' "Y|2|dc:creator", which Load splits back into the three fields. The name is saved as
    ''' originally assigned, not lowercased.
    ''' </summary>
    Public Function Save() As String Implements BatchListItem.Save
        Return "Y|" + CInt(_Param.Action).ToString +
                "|" + _Param.XMPString
    End Function

    ''' <summary>
    ''' The list text is the XMP name, a pipe, then a localized label chosen by Action, with the
    ''' NoAction label for any other value. For example, "dc:rights" with Delete shows "dc:rights|"
    ''' followed by the toDelete resource string.
    ''' </summary>
    Public Overrides Function ToString() As String
        Select Case _Param.Action
            Case XMPAction.ToXMP
                Return If(_Param.Action = XMPAction.ToXMP, "", "") + _Param.XMPString +
                        "|" + ResourceHelper.ResourceString(ResourceHelper.ResourceIndex.toExport)
            Case XMPAction.FromXMP
                Return If(_Param.Action = XMPAction.ToXMP, "", "") + _Param.XMPString +
                        "|" + ResourceHelper.ResourceString(ResourceHelper.ResourceIndex.toImport)
            Case XMPAction.Delete
                Return If(_Param.Action = XMPAction.ToXMP, "", "") + _Param.XMPString +
                        "|" + ResourceHelper.ResourceString(ResourceHelper.ResourceIndex.toDelete)
            Case Else
                Return If(_Param.Action = XMPAction.ToXMP, "", "") + _Param.XMPString +
                        "|" + ResourceHelper.ResourceString(ResourceHelper.ResourceIndex.NoAction)
        End Select
    End Function

#End Region ' Basic Functions

#Region "Exif.Write Functions"

    ''' <summary>
    ''' Delete counts as both an XMP read and an XMP write, while FromXMP only reads XMP and ToXMP
    ''' only writes it.
    ''' </summary>
    Public Function XMPRead() As Boolean Implements BatchListItem.XMPRead
        If _Param.Action.Equals(XMPAction.FromXMP) OrElse _Param.Action.Equals(XMPAction.Delete) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Any Action outside ToXMP, FromXMP and Delete gives False here and in XMPRead.
    ''' </summary>
    Public Function XMPWrite() As Boolean Implements BatchListItem.XMPWrite
        If _Param.Action.Equals(XMPAction.ToXMP) OrElse _Param.Action.Equals(XMPAction.Delete) Then Return True
        Return False
    End Function

#End Region ' Exif.Write Functions

#Region "ColorListItem"

    ''' <summary>
    ''' The colour getters return constants, so every item of this type looks the same in the list;
    ''' values passed to the setters are not kept.
    ''' </summary>
    Public Property BackColor As System.Drawing.Color Implements ColorListItem.BackColor
        Get
            Return Color.Cyan
        End Get
        Set(value As Color)

        End Set
    End Property

    Public Property ForeColor As System.Drawing.Color Implements ColorListItem.ForeColor
        Get
            Return Color.Black
        End Get
        Set(value As Color)

        End Set
    End Property

    ''' <summary>
    ''' The selected state is fixed as well: dark cyan behind yellow text.
    ''' </summary>
    Public Property SelectedBackColor As System.Drawing.Color Implements ColorListItem.SelectedBackColor
        Get
            Return Color.DarkCyan
        End Get
        Set(value As Color)

        End Set
    End Property

    Public Property SelectedForeColor As System.Drawing.Color Implements ColorListItem.SelectedForeColor
        Get
            Return Color.Yellow
        End Get
        Set(value As Color)

        End Set
    End Property

#End Region ' ColorListItem

#Region "_Param"

    ''' <summary>
    ''' Exposes the same _Param instance that the XMP and Action setters fill, including its tag
    ''' lists and IFD positions.
    ''' </summary>
    Public ReadOnly Property Parameter As XMPParam
        Get
            Return _Param
        End Get
    End Property

    ''' <summary>
    ''' Position value required by BatchListItem; this class only stores and returns it.
    ''' </summary>
    Public Property Index As Integer Implements BatchListItem.Index
        Get
            Return _Index
        End Get
        Set(Value As Integer)
            _Index = Value
        End Set
    End Property

#End Region ' _Param

End Class

End Namespace
