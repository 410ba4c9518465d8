#Region "Enum's"
''' <summary>
''' Contains the several IPTC-Tags
''' </summary>
''' <remarks>
''' </remarks>
Public Enum IPTCEnvelopeTag As Byte
  'Envelope Record
  Version = 0               'Ver:  4
  Destination = 5           'Des: 1024
  FileFormat = 20           'Fil:    2
  FileVersion = 22          'Fiv:    2
  ServiceIdentifier = 30    'Ser:  256
  EnvelopeNumber = 40       'Env:    8
  ProductID = 50            'Pro:   32
  EnvelopePriority = 60     'Pri:    1
  DateSent = 70             'Dat:    8
    TimeSent = 80             'Tim:   11
    CodedCharacterSet = 90    'Set:   32
  UniqueObjectName = 100    'Uno:  817
  ARMIdentifier = 120       'Arm:    2
  ARMVersion = 122          'Amv:    2
End Enum

''' <summary>
''' Enum for the Application Record Definitions
''' </summary>
''' <remarks>
''' </remarks>
Public Enum IPTCApplicationTag As Byte
  Version = 0                       'Ver:   2
  ObjectTypeReference = 3           'Otr:  67
  ObjectAttributeReference = 4      'Oar:  67
  ObjectName = 5                    'Obj:   3
  EditState = 7                     'Edi:  2  '1
  EditorialUpdate = 8               'EUp:  2  '2(Domain/Neues Bild)
  Urgency = 10                      'Urg:  1
  SubjectReference = 12             'Sub: 236
  Category = 15                     'Cat:   3
  SupplementalCategories = 20       'Sca: 32
  FixtureIdentifier = 22            'Fid:  32
  Keywords = 25                     'Keywords    : 64
  ContentLocationCode = 26          'Lco:   3
  ContentLocationName = 27          'Lna:  64
  ReleaseDate = 30                  'Rel:   8
  ReleaseTime = 35                  'Rti:  11
  ExpirationDate = 37               'Exp:   8
  ExpirationTime = 38               'Exp:  11
  SpecialInstructions = 40          'Ins: 256
  ActionAdvised = 42                'Act:   2
  ReferenceService = 45             'Ref:  10
  ReferenceDate = 47                'Reg:   8
  ReferenceNumber = 50              'Ref:   8
  DateCreated = 55                  'Dat:   8
  TimeCreated = 60                  'Tim:  11
  DigitalCreationDate = 62          'Cda:   8
  DigitalCreationTime = 63          'Cti:  11
  OriginatingProgram = 65           'Prg:  32
  ProgramVersion = 70               'Pry:  10
  ObjectCycle = 75                  'Obc:   2
  ByLine = 80                       'Aut: 32
  ByLineTitle = 85                  'Aur: 32
  City = 90                         'Cit: 32
  SubLocation = 92                  'Ssd: 32
  ProvinceState = 95                'Sta: 32
  CountryPrimaryLocationCode = 100 'Com:  3
  CountryPrimaryLocationName = 101  'Con  64
  OriginalTransmissionReference = 103 'Trn  32
  Headline = 105                    'Hea: 64
  Credit = 110                      'Crd: 32
  Source = 115                      'Src  32
  CopyrightNotice = 116             'Cop  128
    Contact = 118                     'Cot  128
  CaptionAbstract = 120             'Des: 256
  WriterEditor = 122                'Wri: 32
  RasterizedCaption = 125           'Rcp:_2080
  ImageType = 130                   'Itp:   2
  ImageOrientation = 131            'Ior:   1
  LanguageIdentifier = 135          'Lid:   3
  AudioType = 150                   'Atp:   2
  AudioSamplingRate = 151           'Asa:   6
  AudioSamplingResolution = 152     'Asr:   2
  AudioDuration = 153               'Adu:   6
  AudioOutcue = 154                 'Aou:  64
  ObjectPreviewFileFormat = 200    'Ver:   2
  ObjectPreviewFileVersion = 201   'PrV:   2 
    ObjectPreviewData = 202           'Dat: 256000

End Enum

''' <summary>
''' Contains the IPTC-NewsphotoTags
''' </summary>
''' <remarks>
''' </remarks>
Public Enum IPTCNewsPhotoTag As Byte
  'Pre-ObjectDescriptor Record
  Version = 0                       'Ver:   2
  PictureNumber = 10                'Pnu:  16   '10
  ImageWidth = 20                   'Pwi:   8   '20
  ImageHeight = 30                  'Phe:   8   '30
  PixelWidth = 40                   'Pnx:   8   '40
  PixelHeight = 50                  'Pny:   8   '50
  SupplementalType = 55             'Sup:   1   '55
  ColorRepresentation = 60          'Col:   2   '60
  InterchangeColorSpace = 64        'Ics:   3   '64
  ColorSequence = 65                'Cse: 100   '65
  ICCProfile = 66                   'Icc:_512   '66
  ColorCalibrationMatrix = 70       'Ccm:_512   '70
  LookUpTable = 80                  'Clu: 1536  '80
  NumIndexEntries = 84              'Nie:  3.4  '84
  ColorPalette = 85                 'Cpt: 1536  '85
  BitsPerSample = 86                'Bps: 1.3  '86
  SampleStructure = 90              'Sst:   1  '90
  ScanningDirection = 100           'Sdt:   1  '100
  ImageRotation = 102               'Irt:   1  '102
  DataCompressionMethod = 110       'Dcm:  32  '110
  QuantizationMethod = 120          'Qta:   2  '120
  EndPoints = 125                   'Eng:  68  '125
  ExcursionTolerance = 130          'Aet:   1  '130
  BitsPerComponent = 135            'Abc:  18  '135
  MaximumDensityRange = 140         'Dmn:   2  '140
  GammaCompensatedValue = 145      'Dng:   2  '145

End Enum

''' <summary>
''' Contains the Object-Embedding-Tag's of IPTC-Standard
''' </summary>
''' <remarks></remarks>
Public Enum IPTCObjectTag As Byte
  Version = 0
  'Fake
  SubFile = 10
End Enum

Public Enum IPTCPreObjectTag As Byte
  Version = 0
  'Fake
  SizeMode = 10
  MaxSubFileSize = 20

  ObjectSizeAnnounced = 90

  'Fake
  MaximumObjectSize = 95
End Enum

Public Enum IPTCPostObjectTag As Byte
  Version = 0
  'Fake
  ConfirmedObjectSize = 10

End Enum

''' <summary>
''' Contains the IPTC-Records
''' </summary>
''' <remarks></remarks>
Public Enum IPTCRecord As Byte
  Undefined = 0
  Envelope = 1
  Application = 2
  NewsPhoto = 3
  PreObject = 7
  [Object] = 8

  PostObject = 9
End Enum

''' <summary>
''' the Data-Type of the Values
''' </summary>
''' <remarks>
''' </remarks>
Public Enum IPTCValueType
  [Nothing] = 0
  [Binary] = 1
  [String] = 2
  [Integer] = 3
  [UShort] = 4
  [Byte] = 5
  [Date] = 6
  [UTCDateTime] = 7
End Enum

''' <summary>
''' IPTC-Datatypes
''' </summary>
''' <remarks>
''' </remarks>
Public Enum IPTCFieldFormat
  Undefined
  [Date]
  [DateTime]
  [Time]
  [String]
  [UniCode]
  [UserComment]
  [Number]
End Enum

Public Enum BinaryCharSet
  UnKnown
  [Default]
  [Ascii]
  [Macintosh]
  [UTF7]
  [UTF8]
  [UTF32]
  [Unicode]
  [CodePage]
End Enum
#End Region
