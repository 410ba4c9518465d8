Partial Public Class IPTCTag
	Implements RenraRia.Localization.ILocalizationResource

	''' <summary>
	''' Gives a display text for the field that the pair Section and Tag identify. The property is
	''' read-only, so that pair is set elsewhere, for example by Create from the bytes TagNr
	''' returns. The same Tag number is read through a different tag enum for each Section, so one
	''' number can name different fields in different records. A pair with no entry below yields
	''' xHexTag() instead of a qi.gdo call.
	''' </summary>
	Public ReadOnly Property Name() As String
		Get
			' Only Object, Envelope, Application, NewsPhoto, PreObject and PostObject have tables
			' here. Any other IPTCRecord value, including one cast from an arbitrary byte in
			' Create, goes to the final Case Else.
			Select Case Section
				Case IPTCRecord.Object
					' SubFile is the only tag listed for this record, so every other tag here ends
					' in xHexTag().
					Select Case Tag
						Case IPTCObjectTag.SubFile : Return qi.gdo("ObjectReference")

						Case Else
							' This uses the same fallback as an unknown record, so a caller cannot
							' tell an unknown tag in a known record from an unknown record by its
							' Name.
							Return xHexTag()
					End Select

				Case IPTCRecord.Envelope
					' The Envelope table has fourteen cases. A new member added to IPTCEnvelopeTag
					' without a Case here gets xHexTag() as its Name.
					Select Case Tag
						Case IPTCEnvelopeTag.Version : Return qi.gdo("")
						Case IPTCEnvelopeTag.Destination : Return qi.gdo("")
						Case IPTCEnvelopeTag.FileFormat : Return qi.gdo("")
						Case IPTCEnvelopeTag.FileVersion : Return qi.gdo("")
						Case IPTCEnvelopeTag.ServiceIdentifier : Return qi.gdo("")
						Case IPTCEnvelopeTag.EnvelopeNumber : Return qi.gdo("")
						Case IPTCEnvelopeTag.ProductID : Return qi.gdo("")
						Case IPTCEnvelopeTag.EnvelopePriority : Return qi.gdo("")
						Case IPTCEnvelopeTag.DateSent : Return qi.gdo("")
						Case IPTCEnvelopeTag.TimeSent : Return qi.gdo("")
						Case IPTCEnvelopeTag.CodedCharacterSet : Return qi.gdo("CodedCharacterSet")
						Case IPTCEnvelopeTag.UniqueObjectName : Return qi.gdo("")
						Case IPTCEnvelopeTag.ARMIdentifier : Return qi.gdo("")
						Case IPTCEnvelopeTag.ARMVersion : Return qi.gdo("")

						Case Else
							Return xHexTag()
					End Select

				Case IPTCRecord.Application
					' Keys passed to qi.gdo are literals and do not always equal the enum member
					' name. Renaming an enum member leaves its key unchanged, and changing a key
					' means editing the literal in its Case.
					Select Case Tag
						Case IPTCApplicationTag.Version : Return qi.gdo("RecordVersion")
						Case IPTCApplicationTag.ObjectTypeReference : Return qi.gdo("Object Type")
						Case IPTCApplicationTag.ObjectAttributeReference : Return qi.gdo("ObjectTypeReference")
						Case IPTCApplicationTag.EditState : Return qi.gdo("")
						Case IPTCApplicationTag.EditorialUpdate : Return qi.gdo("")
						Case IPTCApplicationTag.Urgency : Return qi.gdo("")
						Case IPTCApplicationTag.SubjectReference : Return qi.gdo("")
						Case IPTCApplicationTag.Category : Return qi.gdo("")
						Case IPTCApplicationTag.SupplementalCategories : Return qi.gdo("")
						Case IPTCApplicationTag.Keywords : Return qi.gdo("Keywords")
						Case IPTCApplicationTag.ContentLocationCode : Return qi.gdo("LocationCode")
						Case IPTCApplicationTag.ContentLocationName : Return qi.gdo("LocationName")
						Case IPTCApplicationTag.ReleaseDate : Return qi.gdo("ReleaseDate")
						Case IPTCApplicationTag.ReleaseTime : Return qi.gdo("ReleaseTime")
						Case IPTCApplicationTag.ExpirationDate : Return qi.gdo("ExpirationDate")
						Case IPTCApplicationTag.ExpirationTime : Return qi.gdo("ExpirationTime")
						Case IPTCApplicationTag.SpecialInstructions : Return qi.gdo("SpecialInstructions")
						Case IPTCApplicationTag.ActionAdvised : Return qi.gdo("")
						Case IPTCApplicationTag.ReferenceService : Return qi.gdo("")
						Case IPTCApplicationTag.ReferenceDate : Return qi.gdo("")
						Case IPTCApplicationTag.ReferenceNumber : Return qi.gdo("")
						Case IPTCApplicationTag.ObjectName : Return qi.gdo("ObjectName")
						Case IPTCApplicationTag.DateCreated : Return qi.gdo("DateCreated")
						Case IPTCApplicationTag.TimeCreated : Return qi.gdo("TimeCreated")
						Case IPTCApplicationTag.DigitalCreationDate : Return qi.gdo("DigitalDateCreated")
						Case IPTCApplicationTag.DigitalCreationTime : Return qi.gdo("DigitalTimeCreated")
						Case IPTCApplicationTag.OriginatingProgram : Return qi.gdo("OriginatingProgram")
						Case IPTCApplicationTag.ProgramVersion : Return qi.gdo("ProgramVersion")
						Case IPTCApplicationTag.ObjectCycle : Return qi.gdo("ObjectCycle")
						' ByLine passes "Author" and ByLineTitle passes "AuthorsPosition", so the
						' key reflects the displayed meaning rather than the enum name.
						Case IPTCApplicationTag.ByLine : Return qi.gdo("Author")
						Case IPTCApplicationTag.ByLineTitle : Return qi.gdo("AuthorsPosition")
						' These keys are separate from the names TagNr accepts. TagNr matches
						' "ccity" for the pair {2, 90}, while this case passes "City", so a field
						' added to one table is not added to the other.
						Case IPTCApplicationTag.City : Return qi.gdo("City")
						Case IPTCApplicationTag.SubLocation : Return qi.gdo("SubLocation")
						Case IPTCApplicationTag.ProvinceState : Return qi.gdo("ProvinceState")
						Case IPTCApplicationTag.CountryPrimaryLocationCode : Return qi.gdo("CountryPrimaryLocationCode")
						Case IPTCApplicationTag.CountryPrimaryLocationName : Return qi.gdo("CountryPrimaryLocationName")
						Case IPTCApplicationTag.OriginalTransmissionReference : Return qi.gdo("OriginalTransmissionReference")
						Case IPTCApplicationTag.Headline : Return qi.gdo("Headline")
						Case IPTCApplicationTag.Credit : Return qi.gdo("Credit")
						Case IPTCApplicationTag.Source : Return qi.gdo("Source")
						Case IPTCApplicationTag.CopyrightNotice : Return qi.gdo("Copyright")
						Case IPTCApplicationTag.Contact : Return qi.gdo("Contacts")
						Case IPTCApplicationTag.CaptionAbstract : Return qi.gdo("Description")
						Case IPTCApplicationTag.WriterEditor : Return qi.gdo("WriterEditor")
						Case IPTCApplicationTag.RasterizedCaption : Return qi.gdo("RasterizedCaption")
						Case IPTCApplicationTag.ImageType : Return qi.gdo("ImageType")
						Case IPTCApplicationTag.ImageOrientation : Return qi.gdo("ImageOrientation")
						Case IPTCApplicationTag.LanguageIdentifier : Return qi.gdo("LanguageIdentifier")
						Case IPTCApplicationTag.AudioType : Return qi.gdo("AudioType")
						Case IPTCApplicationTag.AudioSamplingRate : Return qi.gdo("AudioSamplingRate")
						Case IPTCApplicationTag.AudioSamplingResolution : Return qi.gdo("AudioSamplingResolution")
						Case IPTCApplicationTag.AudioDuration : Return qi.gdo("AudioDuration")
						Case IPTCApplicationTag.AudioOutcue : Return qi.gdo("AudioOutcue")
						Case IPTCApplicationTag.OriginalTransmissionReference : Return qi.gdo("TransmissionReference")
						Case IPTCApplicationTag.ObjectPreviewFileFormat : Return qi.gdo("ObjectDataPreviewFileFormat")
						Case IPTCApplicationTag.ObjectPreviewFileVersion : Return qi.gdo("ObjectDataPreviewFileFormatVersion")
						Case IPTCApplicationTag.ObjectPreviewData : Return qi.gdo("ObjectDataPreviewData")
						' Application tags without a Case, such as FixtureIdentifier, reach this
						' branch. FixtureIdentifier can still be written through the Value setter,
						' but its Name is xHexTag().
						Case Else
							Return xHexTag()
					End Select


				Case IPTCRecord.NewsPhoto
					' In the NewsPhoto table, ImageWidth passes "PixelsPerLine" and ImageHeight
					' passes "NumberOfLines", so these keys name the content, not the enum
					' members.
					Select Case Tag
						Case IPTCNewsPhotoTag.Version : Return qi.gdo("PhotosVersionID")
						Case IPTCNewsPhotoTag.PictureNumber : Return qi.gdo("PictureNumber")
						Case IPTCNewsPhotoTag.ImageWidth : Return qi.gdo("PixelsPerLine")
						Case IPTCNewsPhotoTag.ImageHeight : Return qi.gdo("NumberOfLines")
						Case IPTCNewsPhotoTag.PixelWidth : Return qi.gdo("")
						Case IPTCNewsPhotoTag.PixelHeight : Return qi.gdo("")
						Case IPTCNewsPhotoTag.SupplementalType : Return qi.gdo("")
						Case IPTCNewsPhotoTag.ColorRepresentation : Return qi.gdo("")
						Case IPTCNewsPhotoTag.InterchangeColorSpace : Return qi.gdo("")
						Case IPTCNewsPhotoTag.ColorSequence : Return qi.gdo("")
						Case IPTCNewsPhotoTag.ICCProfile : Return qi.gdo("")
						Case IPTCNewsPhotoTag.ColorCalibrationMatrix : Return qi.gdo("")
						Case IPTCNewsPhotoTag.LookupTable : Return qi.gdo("")
						Case IPTCNewsPhotoTag.NumIndexEntries : Return qi.gdo("")
						Case IPTCNewsPhotoTag.ColorPalette : Return qi.gdo("")
						Case IPTCNewsPhotoTag.BitsPerSample : Return qi.gdo("")
						Case IPTCNewsPhotoTag.SampleStructure : Return qi.gdo("")
						Case IPTCNewsPhotoTag.ScanningDirection : Return qi.gdo("ScanningDirection")
						Case IPTCNewsPhotoTag.ImageRotation : Return qi.gdo("ImageRotation")
						Case IPTCNewsPhotoTag.DataCompressionMethod : Return qi.gdo("")
						Case IPTCNewsPhotoTag.QuantizationMethod : Return qi.gdo("")
						Case IPTCNewsPhotoTag.EndPoints : Return qi.gdo("")
						Case IPTCNewsPhotoTag.ExcursionTolerance : Return qi.gdo("")
						Case IPTCNewsPhotoTag.BitsPerComponent : Return qi.gdo("")
						Case IPTCNewsPhotoTag.MaximumDensityRange : Return qi.gdo("")
						Case IPTCNewsPhotoTag.GammaCompensatedValue : Return qi.gdo("")
						Case Else
							Return xHexTag()
					End Select


				Case IPTCRecord.PreObject
					' PreObject lists four size-related tags. Any other tag number in this record
					' falls back to xHexTag().
					Select Case Tag
						Case IPTCPreObjectTag.SizeMode : Return qi.gdo("SizeMode")
						Case IPTCPreObjectTag.MaxSubfileSize : Return qi.gdo("MaxSubfileSize")
						Case IPTCPreObjectTag.ObjectSizeAnnounced : Return qi.gdo("ObjectSizeAnnounced")
						Case IPTCPreObjectTag.MaximumObjectSize : Return qi.gdo("MaximumObjectSize")
						Case Else
							Return xHexTag()
					End Select


				Case IPTCRecord.PostObject
					' PostObject has a single entry, ConfirmedObjectSize.
					Select Case Tag
						Case IPTCPostObjectTag.ConfirmedObjectSize : Return qi.gdo("ConfirmedObjectSize")
						Case Else
							Return xHexTag()
					End Select


				' This is reached for any Section value not handled above. It returns the same
				' xHexTag() text as the per-record fallbacks.
				Case Else
					Return xHexTag()
			End Select

		End Get
	End Property

End Class
