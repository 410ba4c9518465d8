Partial Public Class IPTCTag
	Implements RenraRia.Localization.ILocalizationResource

	Public ReadOnly Property Name() As String
		Get
			Select Case Section
				Case IPTCRecord.Object
					Select Case Tag
						Case IPTCObjectAttributeDataSet.ObjectReference : Return qi.gdo("ObjectReference")

						Case Else
							Return xHexTag()
					End Select

				Case IPTCRecord.Envelope
					Select Case Tag
						Case IPTCEnvelopeDataSet.ModelVersion : Return qi.gdo("")
						Case IPTCEnvelopeDataSet.Destination : Return qi.gdo("")
						Case IPTCEnvelopeDataSet.FileFormat : Return qi.gdo("")
						Case IPTCEnvelopeDataSet.FileFormatVersion : Return qi.gdo("")
						Case IPTCEnvelopeDataSet.ServiceIdentifier : Return qi.gdo("")
						Case IPTCEnvelopeDataSet.EnvelopeNumber : Return qi.gdo("")
						Case IPTCEnvelopeDataSet.ProductID : Return qi.gdo("")
						Case IPTCEnvelopeDataSet.EnvelopePriority : Return qi.gdo("")
						Case IPTCEnvelopeDataSet.DateSent : Return qi.gdo("")
						Case IPTCEnvelopeDataSet.TimeSent : Return qi.gdo("")
						Case IPTCEnvelopeDataSet.CodedCharacterSet : Return qi.gdo("CodedCharacterSet")
						Case IPTCEnvelopeDataSet.UNO : Return qi.gdo("")
						Case IPTCEnvelopeDataSet.ARMIdentifier : Return qi.gdo("")
						Case IPTCEnvelopeDataSet.ARMVersion : Return qi.gdo("")

						Case Else
							Return xHexTag()
					End Select

				Case IPTCRecord.Application
					Select Case Tag
						Case IPTCApplication2DataSet.RecordVersion : Return qi.gdo("RecordVersion")
						Case IPTCApplication2DataSet.ObjectType : Return qi.gdo("Object Type")
						Case IPTCApplication2DataSet.ObjectAttribute : Return qi.gdo("ObjectTypeReference")
						Case IPTCApplication2DataSet.EditStatus : Return qi.gdo("")
						Case IPTCApplication2DataSet.EditorialUpdate : Return qi.gdo("")
						Case IPTCApplication2DataSet.Urgency : Return qi.gdo("")
						Case IPTCApplication2DataSet.SubjectReference : Return qi.gdo("")
						Case IPTCApplication2DataSet.Category : Return qi.gdo("")
						Case IPTCApplication2DataSet.SupplementalCategory : Return qi.gdo("")
						Case IPTCApplication2DataSet.Keywords : Return qi.gdo("Keywords")
						Case IPTCApplication2DataSet.LocationCode : Return qi.gdo("LocationCode")
						Case IPTCApplication2DataSet.LocationName : Return qi.gdo("LocationName")
						Case IPTCApplication2DataSet.ReleaseDate : Return qi.gdo("ReleaseDate")
						Case IPTCApplication2DataSet.ReleaseTime : Return qi.gdo("ReleaseTime")
						Case IPTCApplication2DataSet.ExpirationDate : Return qi.gdo("ExpirationDate")
						Case IPTCApplication2DataSet.ExpirationTime : Return qi.gdo("ExpirationTime")
						Case IPTCApplication2DataSet.SpecialInstructions : Return qi.gdo("SpecialInstructions")
						Case IPTCApplication2DataSet.ActionAdvised : Return qi.gdo("")
						Case IPTCApplication2DataSet.ReferenceService : Return qi.gdo("")
						Case IPTCApplication2DataSet.ReferenceDate : Return qi.gdo("")
						Case IPTCApplication2DataSet.ReferenceNumber : Return qi.gdo("")
						Case IPTCApplication2DataSet.ObjectName : Return qi.gdo("ObjectName")
						Case IPTCApplication2DataSet.DateCreated : Return qi.gdo("DateCreated")
						Case IPTCApplication2DataSet.TimeCreated : Return qi.gdo("TimeCreated")
						Case IPTCApplication2DataSet.DigitalDateCreated : Return qi.gdo("DigitalDateCreated")
						Case IPTCApplication2DataSet.DigitalTimeCreated : Return qi.gdo("DigitalTimeCreated")
						Case IPTCApplication2DataSet.OriginatingProgram : Return qi.gdo("OriginatingProgram")
						Case IPTCApplication2DataSet.ProgramVersion : Return qi.gdo("ProgramVersion")
						Case IPTCApplication2DataSet.ObjectCycle : Return qi.gdo("ObjectCycle")
						Case IPTCApplication2DataSet.ByLine : Return qi.gdo("Author")
						Case IPTCApplication2DataSet.ByLineTitle : Return qi.gdo("AuthorsPosition")
						Case IPTCApplication2DataSet.City : Return qi.gdo("City")
						Case IPTCApplication2DataSet.SubLocation : Return qi.gdo("SubLocation")
						Case IPTCApplication2DataSet.ProvinceState : Return qi.gdo("ProvinceState")
						Case IPTCApplication2DataSet.CountryPrimaryLocationCode : Return qi.gdo("CountryPrimaryLocationCode")
						Case IPTCApplication2DataSet.CountryPrimaryLocationName : Return qi.gdo("CountryPrimaryLocationName")
						Case IPTCApplication2DataSet.OriginalTransmissionReference : Return qi.gdo("OriginalTransmissionReference")
						Case IPTCApplication2DataSet.Headline : Return qi.gdo("Headline")
						Case IPTCApplication2DataSet.CreditLine : Return qi.gdo("Credit")
						Case IPTCApplication2DataSet.Source : Return qi.gdo("Source")
						Case IPTCApplication2DataSet.CopyrightNotice : Return qi.gdo("Copyright")
						Case IPTCApplication2DataSet.Contact : Return qi.gdo("Contacts")
						Case IPTCApplication2DataSet.Caption : Return qi.gdo("Description")
						Case IPTCApplication2DataSet.WriterEditor : Return qi.gdo("WriterEditor")
						Case IPTCApplication2DataSet.RasterizedCaption : Return qi.gdo("RasterizedCaption")
						Case IPTCApplication2DataSet.ImageType : Return qi.gdo("ImageType")
						Case IPTCApplication2DataSet.ImageOrientation : Return qi.gdo("ImageOrientation")
						Case IPTCApplication2DataSet.LanguageIdentifier : Return qi.gdo("LanguageIdentifier")
						Case IPTCApplication2DataSet.AudioType : Return qi.gdo("AudioType")
						Case IPTCApplication2DataSet.AudioSamplingRate : Return qi.gdo("AudioSamplingRate")
						Case IPTCApplication2DataSet.AudioSamplingResolution : Return qi.gdo("AudioSamplingResolution")
						Case IPTCApplication2DataSet.AudioDuration : Return qi.gdo("AudioDuration")
						Case IPTCApplication2DataSet.AudioOutcue : Return qi.gdo("AudioOutcue")
						Case IPTCApplication2DataSet.JobID : Return qi.gdo("TransmissionReference")
						Case IPTCApplication2DataSet.ObjectDataPreviewFileFormat : Return qi.gdo("ObjectDataPreviewFileFormat")
						Case IPTCApplication2DataSet.ObjectDataPreviewFileFormatVersion : Return qi.gdo("ObjectDataPreviewFileFormatVersion")
						Case IPTCApplication2DataSet.ObjectDataPreviewData : Return qi.gdo("ObjectDataPreviewData")
						Case Else
							Return xHexTag()
					End Select


				Case IPTCRecord.NewsPhoto
					Select Case Tag
						Case IPTCNewsPhotoDataSet.PhotosVersionID : Return qi.gdo("PhotosVersionID")
						Case IPTCNewsPhotoDataSet.PictureNumber : Return qi.gdo("PictureNumber")
						Case IPTCNewsPhotoDataSet.PixelsPerLine : Return qi.gdo("PixelsPerLine")
						Case IPTCNewsPhotoDataSet.NumberOfLines : Return qi.gdo("NumberOfLines")
						Case IPTCNewsPhotoDataSet.PixelSizeInScanningDirection : Return qi.gdo("")
						Case IPTCNewsPhotoDataSet.PixelSizePerpendicularToScanningDirection : Return qi.gdo("")
						Case IPTCNewsPhotoDataSet.SupplementType : Return qi.gdo("")
						Case IPTCNewsPhotoDataSet.ColourRepresentation : Return qi.gdo("")
						Case IPTCNewsPhotoDataSet.InterchangeColourSpace : Return qi.gdo("")
						Case IPTCNewsPhotoDataSet.ColourSequence : Return qi.gdo("")
						Case IPTCNewsPhotoDataSet.ICCInputColourProfile : Return qi.gdo("")
						Case IPTCNewsPhotoDataSet.ColourCalibrationMatrix : Return qi.gdo("")
						Case IPTCNewsPhotoDataSet.LookupTable : Return qi.gdo("")
						Case IPTCNewsPhotoDataSet.NumIndexEntries : Return qi.gdo("")
						Case IPTCNewsPhotoDataSet.ColourPalette : Return qi.gdo("")
						Case IPTCNewsPhotoDataSet.NumberOfBitsPerSample : Return qi.gdo("")
						Case IPTCNewsPhotoDataSet.SamplingStructure : Return qi.gdo("")
						Case IPTCNewsPhotoDataSet.ScanningDirection : Return qi.gdo("ScanningDirection")
						Case IPTCNewsPhotoDataSet.ImageRotation : Return qi.gdo("ImageRotation")
						Case IPTCNewsPhotoDataSet.DataCompressionMethod : Return qi.gdo("")
						Case IPTCNewsPhotoDataSet.QuantisationMethod : Return qi.gdo("")
						Case IPTCNewsPhotoDataSet.EndPoints : Return qi.gdo("")
						Case IPTCNewsPhotoDataSet.ExcursionTolerance : Return qi.gdo("")
						Case IPTCNewsPhotoDataSet.BitsPerComponent : Return qi.gdo("")
						Case IPTCNewsPhotoDataSet.MaximumDensityRange : Return qi.gdo("")
						Case IPTCNewsPhotoDataSet.GammaCompensatedValue : Return qi.gdo("")
						Case Else
							Return xHexTag()
					End Select


				Case IPTCRecord.PreObject
					Select Case Tag
						Case IPTCPreObjectDataSet.SizeMode : Return qi.gdo("SizeMode")
						Case IPTCPreObjectDataSet.MaxSubfileSize : Return qi.gdo("MaxSubfileSize")
						Case IPTCPreObjectDataSet.ObjectSizeAnnounced : Return qi.gdo("ObjectSizeAnnounced")
						Case IPTCPreObjectDataSet.MaximumObjectSize : Return qi.gdo("MaximumObjectSize")
						Case Else
							Return xHexTag()
					End Select


				Case IPTCRecord.PostObject
					Select Case Tag
						Case IPTCPostObjectDataSet.ConfirmedObjectSize : Return qi.gdo("ConfirmedObjectSize")
						Case Else
							Return xHexTag()
					End Select


				Case Else
					Return xHexTag()
			End Select

		End Get
	End Property

End Class
