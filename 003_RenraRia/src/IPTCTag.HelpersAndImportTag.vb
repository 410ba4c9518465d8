Imports RenraRia.Localization

Partial Public Class IPTCTag
  Implements ILocalizationResource

#Region "Protected Functions"
  ''' <summary>
  ''' The result depends on the stored byte count. With 11 or more bytes only the first 11 are
  ''' parsed. With exactly 6 the time is parsed without an offset. Any other count gives a default
  ''' UTCDateTime, and so does a parse that throws or returns Nothing.
  ''' </summary>
  Private Function GetDateTimeValue() As RenraRia.Types.UTCDateTime
    'Value format: HHMMSS±hhmm
    Select Case mv_Value.Count
      Case Is >= 11
        Try
          Return If(RenraRia.Types.UTCDateTime.FromString(mv_Value.getString(0, 11), RenraRia.Dialog.Routinen.TimeBasics.DateTimeType.IPTCTime), New RenraRia.Types.UTCDateTime)
        Catch
          Return New RenraRia.Types.UTCDateTime
        End Try
      Case 6
        Try
          'TimeZone omitted, so can only return UTC
          Return If(RenraRia.Types.UTCDateTime.FromString(mv_Value.getString(0, 6), RenraRia.Dialog.Routinen.TimeBasics.DateTimeType.IPTCTime), New RenraRia.Types.UTCDateTime)
        Catch
          Return New RenraRia.Types.UTCDateTime
        End Try
      Case Else
        Return New RenraRia.Types.UTCDateTime
    End Select
  End Function

  ''' <summary>
  ''' Reads four, two and two characters from offsets 0, 4 and 6. A short value, non-digit text or a
  ''' value CInt rejects throws into the Catch and gives Date.MinValue. DateSerial rolls
  ''' out-of-range parts forward instead of throwing, so month 13 of 2020 becomes January 2021.
  ''' </summary>
  Private Function GetDateValue() As Date
    'Value format: YYYYMMDD
    Try
      Return DateSerial(CInt(mv_Value.getString(0, 4)), CInt(mv_Value.getString(4, 2)), CInt(mv_Value.getString(6, 2)))
    Catch
      Return Date.MinValue
    End Try
  End Function

  ''' <summary>
  ''' A UTCDateTime is unwrapped to its DateTime first, so it takes the Date branch below. Any other
  ''' value is stored as given, capped at 8 characters.
  ''' </summary>
  Private Sub SetDateValue(ByVal vUsrVal As Object)
    'Value format: YYYYMMDD
    If TypeOf vUsrVal Is RenraRia.Types.UTCDateTime Then vUsrVal = DirectCast(vUsrVal, RenraRia.Types.UTCDateTime).DateTime
    If TypeOf vUsrVal Is Date Then
      ' Invariant culture keeps the digits fixed whatever the thread culture is. For example, 5
      ' March 2021 becomes "20210305".
      SetStringValue(CDate(vUsrVal).ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture), 8, Nothing, Nothing)
    Else
      SetStringValue(vUsrVal, 8, Nothing, Nothing)
    End If
  End Sub

  ''' <summary>
  ''' A UTCDateTime brings its own offset. A plain Date takes the local zone's offset at that
  ''' moment. Anything else is stored as text capped at 11 characters, with no format check.
  ''' </summary>
  Private Sub SetTimeValue(ByVal vUsrVal As Object)
    'Value format: HHMMSS±hhmm
    Dim tTime As Date, tOffset As TimeSpan
    If TypeOf vUsrVal Is RenraRia.Types.UTCDateTime Then
      tTime = DirectCast(vUsrVal, RenraRia.Types.UTCDateTime).DateTime
      tOffset = DirectCast(vUsrVal, RenraRia.Types.UTCDateTime).UTC
    ElseIf TypeOf vUsrVal Is Date Then
      tTime = CDate(vUsrVal)
      tOffset = TimeZone.CurrentTimeZone.GetUtcOffset(tTime)
    Else
      SetStringValue(vUsrVal, 11, Nothing, Nothing)
      Exit Sub
    End If
    ' Duration makes the offset positive, so the sign comes only from the prefix. For example,
    ' 14:30:05 at five hours behind UTC gives "143005-0500".
    SetStringValue(tTime.ToString("HHmmss", Globalization.CultureInfo.InvariantCulture) & If(tOffset < TimeSpan.Zero, "-", "+") & tOffset.Duration.ToString("hhmm"), 11, Nothing, Nothing)
  End Sub

  ''' <summary>
  ''' The buffer is set to 2 bytes before any branch runs, so every path writes exactly one UShort.
  ''' A Binary shorter than 2 bytes, or a non-numeric value, falls through to vDefault.
  ''' </summary>
  Private Sub SetShortValue(ByVal vUsrVal As Object, Optional ByVal vDefault As UShort = 0US)
    mv_Value.Resize(2)
    If TypeOf vUsrVal Is Binary Then
      With DirectCast(vUsrVal, Binary)
        If .Count > 1 Then
          mv_Value.setUShort(0, .getUShort(0))
          Exit Sub
        End If
      End With
    ElseIf IsNumeric(vUsrVal) Then
      ' Masking keeps the low 16 bits: 70000 becomes 4464 and -1 becomes 65535. A value outside
      ' the Integer range makes CInt throw, and nothing here catches that.
      mv_Value.setUShort(0, CUShort(CInt(vUsrVal) And 65535))
      Exit Sub
    End If
    mv_Value.setUShort(0, vDefault)
  End Sub

  ''' <summary>
  ''' This works like SetShortValue but with one byte. An empty Binary or a non-numeric value stores
  ''' vDefault.
  ''' </summary>
  Private Sub SetByteValue(ByVal vUsrVal As Object, Optional ByVal vDefault As Byte = 0)
    mv_Value.Resize(1)
    If TypeOf vUsrVal Is Binary Then
      With DirectCast(vUsrVal, Binary)
        If .Count > 0 Then
          mv_Value.setByte(.getByte(0))
          Exit Sub
        End If
      End With
    ElseIf IsNumeric(vUsrVal) Then
      ' Masking keeps the low 8 bits, so 300 becomes 44 and -1 becomes 255.
      mv_Value.setByte(0, CByte(CInt(vUsrVal) And 255))
      Exit Sub
    End If
    mv_Value.setByte(0, vDefault)
  End Sub

  ''' <summary>
  ''' A vLen of -1 means no cap. The cap counts bytes for a Binary but characters for every other
  ''' input, and Nothing becomes an empty string.
  ''' </summary>
  Private Sub SetStringValue(ByVal vUsrVal As Object, Optional ByVal vLen As Integer = -1, Optional ByVal vValidChars As String = Nothing, Optional ByVal vAllowedCSs As String = Nothing)
    Dim sVal As String
    If TypeOf vUsrVal Is Binary Then
      With DirectCast(vUsrVal, Binary)
        Dim bvc As Integer = .Count
        If bvc > vLen AndAlso vLen > -1 Then
          bvc = vLen
        End If
        sVal = .getString(0, bvc)
      End With
    ElseIf vUsrVal Is Nothing Then
      sVal = ""
    ElseIf TypeOf vUsrVal Is String Then
      If vLen < 0 Then vLen = CStr(vUsrVal).Length
      sVal = Left(CStr(vUsrVal), vLen)
    Else
      If IsNumeric(vUsrVal) OrElse IsDate(vUsrVal) Then
        sVal = vUsrVal.ToString
        If sVal.Length > vLen And vLen > -1 Then
          sVal = sVal.Substring(0, vLen)
        End If
      Else
        sVal = vUsrVal.ToString
        If sVal.Length > vLen AndAlso vLen > -1 Then
          sVal = Left(sVal, vLen)
        End If
      End If
    End If

    Dim pos As Integer
    ' Every character must appear in vValidChars. One stray character empties the value rather
    ' than storing it partly.
    If Not String.IsNullOrEmpty(vValidChars) Then
      For pos = 0 To sVal.Length - 1
        If Not vValidChars.Contains(sVal.Substring(pos, 1)) Then
          'Not a valid character
          mv_Value.Resize(0)
          Exit Sub
        End If
      Next
    End If
    ' Here the test is reversed: any character of vAllowedCSs found in the string empties the
    ' value. The date and time setters pass Nothing for both sets, so neither check runs for them.
    If Not String.IsNullOrEmpty(vAllowedCSs) Then
      For pos = 0 To vAllowedCSs.Length - 1
        If sVal.Contains(vAllowedCSs.Substring(pos, 1)) Then
          mv_Value.Resize(0)
          Exit Sub
        End If
      Next
    End If

    ' The buffer is sized to what GetCodedStringLen reports for sVal before setString writes from
    ' offset 0.
    mv_Value.Resize(mv_Value.GetCodedStringLen(sVal))
    mv_Value.setString(0, sVal, -1)
  End Sub
#End Region

#Region "Properties"
  ''' <summary>
  ''' The getter returns the stored object itself. The setter changes the byte order on the caller's
  ''' own Binary, and assigning Nothing throws when ByteOrder is set.
  ''' </summary>
  Public Property BinaryValue() As Binary
    Get
      Return mv_Value
    End Get
    Set(ByVal value As Binary)
      mv_Value = value
      mv_Value.ByteOrder = ByteOrder.BigEndian 'IPTC spec does not specifically say the byte order is big-endian, but it implies it (the example given in the spec is based on big-endian)
    End Set
  End Property
#End Region

#Region "Public Functions"
  ''' <summary>
  ''' Each clone gets a new Binary built from the source's bytes with the same byte order, name,
  ''' char set and code page. Dirty is carried over, so a changed tag stays marked as changed.
  ''' </summary>
  Public Overridable Function Clone() As IPTCTag
    Dim rVal As New IPTCTag
    rVal.Section = Me.Section
    rVal.Tag = Me.Tag
    rVal.ExtendedLength = Me.ExtendedLength
    rVal.Dirty = Me.Dirty
    rVal.mv_Value = New Binary(Me.mv_Value.getByteArray(-1, -1), Me.mv_Value.ByteOrder, Me.mv_Value.Name, Me.mv_Value.CharSet, Me.mv_Value.CodePageNumber)
    Return rVal
  End Function

  ''' <summary>
  ''' The body matches Clone, but the result is an IPTCImportTag. The Binary made by that type's
  ''' parameterless constructor is replaced straight away.
  ''' </summary>
  Public Function CloneForImport() As IPTCImportTag
    Dim rVal As New IPTCImportTag
    rVal.Section = Me.Section
    rVal.Tag = Me.Tag
    rVal.ExtendedLength = Me.ExtendedLength
    rVal.Dirty = Me.Dirty
    rVal.mv_Value = New Binary(Me.mv_Value.getByteArray(-1, -1), Me.mv_Value.ByteOrder, Me.mv_Value.Name, Me.mv_Value.CharSet, Me.mv_Value.CodePageNumber)
    Return rVal
  End Function
#End Region

#Region "Enums"
  ''' <summary>
  ''' These values index the localized table read by Description. They are grouped by record in tag
  ''' order, so inserting a member shifts every later index and the table entries must move with
  ''' them.
  ''' </summary>
  Public Enum ResourceIndex As Integer
    EnvelopeVersion = 0
    Destination = 1
    FileFormat = 2
    FileVersion = 3
    ServiceIdentifier = 4
    EnvelopeNumber = 5
    ProductID = 6
    EnvelopePriority = 7
    DateSent = 8
    TimeSent = 9
    CodedCharacterSet = 10
    UniqueObjectName = 11
    ARMIdentifier = 12
    ARMVersion = 13
    ApplicationVersion = 14
    ObjectTypeReference = 15
    ObjectAttributeReference = 16
    ObjectName = 17
    EditState = 18
    EditorialUpdate = 19
    Urgency = 20
    SubjectReference = 21
    Category = 22
    SupplementalCategories = 23
    FixtureIdentifier = 24
    Keywords = 25
    ContentLocationCode = 26
    ContentLocationName = 27
    ReleaseDate = 28
    ReleaseTime = 29
    ExpirationDate = 30
    ExpirationTime = 31
    SpecialInstructions = 32
    ActionAdvised = 33
    ReferenceService = 34
    ReferenceDate = 35
    ReferenceNumber = 36
    DateCreated = 37
    TimeCreated = 38
    DigitalCreationDate = 39
    DigitalCreationTime = 40
    OriginatingProgram = 41
    ProgramVersion = 42
    ObjectCycle = 43
    ByLine = 44
    ByLineTitle = 45
    City = 46
    SubLocation = 47
    ProvinceState = 48
    CountryPrimaryLocationCode = 49
    CountryPrimaryLocationName = 50
    OriginalTransmissionReference = 51
    Headline = 52
    Credit = 53
    Source = 54
    CopyrightNotice = 55
    Contact = 56
    CaptionAbstract = 57
    WriterEditor = 58
    RasterizedCaption = 59
    ImageType = 60
    ImageOrientation = 61
    LanguageIdentifier = 62
    AudioType = 63
    AudioSamplingRate = 64
    AudioSamplingResolution = 65
    AudioDuration = 66
    AudioOutcue = 67
    ObjectPreviewFileFormat = 68
    ObjectPreviewFileVersion = 69
    ObjectPreviewData = 70
    NewsPhotoVersion = 71
    PictureNumber = 72
    ImageWidth = 73
    ImageHeight = 74
    PixelWidth = 75
    PixelHeight = 76
    SupplementalType = 77
    ColorRepresentation = 78
    InterchangeColorSpace = 79
    ColorSequence = 80
    ICCProfile = 81
    ColorCalibrationMatrix = 82
    LookUpTable = 83
    NumIndexEntries = 84
    ColorPalette = 85
    BitsPerSample = 86
    SampleStructure = 87
    ScanningDirection = 88
    ImageRotation = 89
    DataCompressionMethod = 90
    QuantizationMethod = 91
    EndPoints = 92
    ExcursionTolerance = 93
    BitsPerComponent = 94
    MaximumDensityRange = 95
    GammaCompensatedValue = 96
    PreObjectVersion = 97
    SizeMode = 98
    MaxSubFileSize = 99
    ObjectSizeAnnounced = 100
    MaximumObjectSize = 101
    ObjectVersion = 102
    SubFile = 103
    PostObjectVersion = 104
    ConfirmedObjectSize = 105
  End Enum
#End Region

End Class

<System.Diagnostics.DebuggerDisplay("IPTCTag: {Name}")> Public Class IPTCImportTag
  Inherits IPTCTag

#Region "Constructors"
  ''' <summary>
  ''' The value starts empty, big-endian and in the Default char set.
  ''' </summary>
  Public Sub New()
    mv_Value = New Binary(Nothing, ByteOrder.BigEndian, "", BinaryCharSet.Default, -1)
  End Sub

  Public Sub New(ByVal sTagName As String, ByVal vValue As Binary, Optional ByVal eReadWithCharSet As BinaryCharSet = BinaryCharSet.UnKnown)
    Dim tga As Byte() = IPTCTag.TagNr(sTagName)
    ' At least two elements are needed. Otherwise Section, Tag and the value stay as construction
    ' left them, and vValue is ignored.
    If tga.GetUpperBound(0) > 0 Then
      Me.Section = CType(tga(0), IPTCRecord)
      Me.Tag = tga(1)
      ' The caller's Binary is changed in place. UnKnown keeps that Binary's own char set; any
      ' other choice overrides it.
      vValue.ByteOrder = ByteOrder.BigEndian
      Select Case eReadWithCharSet
        Case BinaryCharSet.UnKnown
        Case Else
          vValue.CharSet = eReadWithCharSet
      End Select
      mv_Value = vValue
    End If
    tga = Nothing
  End Sub

  Public Sub New(ByVal aTagNr() As Byte, ByVal vValue As Object, Optional ByVal eCharSet As BinaryCharSet = BinaryCharSet.Default, Optional ByVal vCodePageNumber As Integer = -1)
    If aTagNr.Length > 1 Then
      Me.Section = CType(aTagNr(0), IPTCRecord)
      Me.Tag = aTagNr(1)
      ' The buffer is created before Value is assigned. The value is therefore written into a
      ' Binary that already carries eCharSet and vCodePageNumber.
      mv_Value = New Binary(Nothing, ByteOrder.BigEndian, "", eCharSet, vCodePageNumber)
      Me.Value = vValue
    End If
  End Sub
#End Region

#Region "Public Functions"
  ''' <summary>
  ''' Overriding Clone means that copying an import tag through the base type still yields an
  ''' IPTCImportTag.
  ''' </summary>
  Public Overrides Function Clone() As IPTCTag
    Dim rVal As New IPTCImportTag
    rVal.Section = Me.Section
    rVal.Tag = Me.Tag
    rVal.ExtendedLength = Me.ExtendedLength
    rVal.Dirty = Me.Dirty
    rVal.mv_Value = New Binary(Me.mv_Value.getByteArray(-1, -1), Me.mv_Value.ByteOrder, Me.mv_Value.Name, Me.mv_Value.CharSet, Me.mv_Value.CodePageNumber)
    Return rVal
  End Function
#End Region

End Class
