' Wraps a TIFF-style byte buffer (a Binary) and reads and writes typed field values at byte
' offsets, using whatever byte order the buffer has been set to. The constructors either build a
' fresh 8-byte little-endian header, check an existing buffer's marker and ID number, or take a
' buffer holding only IFD data with a separately supplied IFD start. Every typed access first
' checks the requested range against the buffer size and records failures in the public Error
' container rather than throwing. Errors raised inside the Binary are passed through ErrHandler,
' which tags them with the operation held in _FunctionNo, so that field must name the running call
' while the Binary is used. Error messages come from a shared string table, loaded once from an
' external localization section when one exists and otherwise taken from built-in German or
' English text.
Imports RenraRia.Types

Namespace RenraRia.Picture
    Public Class TiffStruct
        Implements Localization.ILocalizationResource

#Region "Local Language Resources"
        ''' <summary>
        ''' Picks the built-in message table by the first two characters of the culture name:
        ''' "de-AT" gives German and anything else gives English. LocalCultureName is set to "de" or
        ''' "en" to match. Callers that only want the strings pass Nothing for it. A culture name
        ''' shorter than two characters is compared whole by Left, so it falls to English.
        ''' </summary>
        Public Shared Function GetLocalResources(ByVal LocalCulture As String, ByRef LocalCultureName As String) As String()
            Select Case Left(LocalCulture, 2)
                Case "de"
                    LocalCultureName = "de"
                    ' Entry order must match ResourceIndex, because callers index this array by
                    ' the enum's integer value and by the error numbers 1 to 7.
                    Return New String() {
                        "Kein Fehler",
                        "System Fehler",
                        "Unbekannter Header Typ!",
                        "Unbekannte Byte Reihenfolge!",
                        "Speicher Adressierungsfehler!",
                        "Speicherbereich nicht beschreibbar!",
                        "Der Wert größer als Null sein!",
                        "Unbekannter Datentyp!"
                    }
                Case Else
                    LocalCultureName = "en"
                    Return New String() {
                        "No error",
                        "System error",
                        "Unknown header type!",
                        "Unknown byte order!",
                        "Memory bounds error!",
                        "Memory not writeable!",
                        "Value must be greater than zero!",
                        "Unknown data type!"
                    }
            End Select
        End Function

        ''' <summary>
        ''' Gives a name to each message slot: NoError is 0 through UnknownDataType at 7. The names
        ''' are the keys looked up in localization sections, and the values are the array positions.
        ''' The error numbers passed to Raise in this class equal these values, for example 4 for a
        ''' read outside the buffer.
        ''' </summary>
        Enum ResourceIndex As Integer
            NoError
            System
            HeaderType
            ByteOrder
            ReadMemoryBounds
            WriteMemoryBound
            ZeroLength
            UnknownDataType
        End Enum
#End Region

#Region "Local Resources Support"
        ''' <summary>
        ''' Holds the shared localization source. It stays Nothing when none is configured, and
        ''' every localization path then falls back to the built-in tables.
        ''' </summary>
        Private Shared WithEvents _LocalizationBase As Localization.LanguageResourceBase

        ''' <summary>
        ''' Holds the full name of the declaring type, which serves as the section name in the
        ''' localization data. It is declared above _Resources so that it is initialized before
        ''' LoadLocalRes reads it, since shared field initializers run in textual order.
        ''' </summary>
        Private Shared ReadOnly _ResourceClassName As String = Reflection.MethodBase.GetCurrentMethod().DeclaringType.FullName

        Private Shared _CurrentCultureName As String
        ''' <summary>
        ''' Filled once when the type is initialized, so every instance shares one message table.
        ''' SetCultureData and SetCurrentCultureName can replace it later.
        ''' </summary>
        Private Shared _Resources As String() = LoadLocalRes()

        ''' <summary>
        ''' Returns the enum member names in declaration order. These are the same keys used when
        ''' loading or exporting localized messages.
        ''' </summary>
        Shared Function ResourceNames() As String()
            Return [Enum].GetNames(GetType(ResourceIndex))
        End Function

        ''' <summary>
        ''' Runs during type initialization. When a localization source exists and has a section for
        ''' the current culture, its values are merged over the built-in table, and the full culture
        ''' name (such as "de-DE") is stored. Otherwise the built-in table is used, and
        ''' _CurrentCultureName receives the short "de" or "en" through the ByRef argument.
        ''' </summary>
        Private Shared Function LoadLocalRes() As String()

            _LocalizationBase = Localization.LocalizationBase.LanguageResource

            Dim LocalCulture As String = My.Application.Culture.Name
            Dim Section As INI.Section
            Dim sResCBase As Localization.LanguageResourceBase = _LocalizationBase
            If sResCBase IsNot Nothing Then
                ' Looks up a section keyed by culture and class name. A missing section means
                ' Nothing, and the code then falls through to the built-in strings.
                Section = _LocalizationBase.LoadResourceDataSection(LocalCulture, _ResourceClassName)
                If Section IsNot Nothing Then
                    _CurrentCultureName = LocalCulture
                    ' The built-in table for the same culture is passed as defaults, so any entry
                    ' the section lacks keeps its hard-coded text.
                    Return Localization.LanguageResourceBase.LoadLocalizationFromSection(Section, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources(LocalCulture, Nothing))
                End If
            End If
            ' Passing _CurrentCultureName ByRef lets GetLocalResources record which built-in
            ' language was chosen.
            Return GetLocalResources(LocalCulture, _CurrentCultureName)
        End Function

        ''' <summary>
        ''' Returns the section name used for this class in the localization data.
        ''' </summary>
        Private Function GetResourceClassName() As String Implements Localization.ILocalizationResource.GetResourceClassName
            Return _ResourceClassName
        End Function

        ''' <summary>
        ''' Lists the two cultures that have built-in tables. The localization framework can offer
        ''' these for export or editing.
        ''' </summary>
        Private Function GetLocalCultureNames() As String() Implements Localization.ILocalizationResource.GetLocalCultureNames
            Return New String() {"de", "en"}
        End Function

        ''' <summary>
        ''' Before any culture has been recorded, this derives "de" or "en" from the application
        ''' culture with the same prefix rule GetLocalResources uses. After that, it returns
        ''' whatever name was stored, which may be a full name like "de-DE".
        ''' </summary>
        Private Function GetCurrentCultureName() As String Implements Localization.ILocalizationResource.GetCurrentCultureName
            If _CurrentCultureName Is Nothing Then
                If My.Application.Culture.Name.StartsWith("de") Then
                    Return "de"
                End If
                Return "en"
            End If
            Return _CurrentCultureName
        End Function

        ''' <summary>
        ''' Exports the current message table paired with the enum names. CultureName is ignored, so
        ''' this always describes the active table. The array is cloned so the caller cannot change
        ''' the shared table through the returned reference. The method always reports True.
        ''' </summary>
        Private Function GetCultureData(ByVal CultureName As String, ByRef Names As String(), ByRef Values As String()) As Boolean Implements Localization.ILocalizationResource.GetCultureData
            Names = [Enum].GetNames(GetType(ResourceIndex))
            If _Resources IsNot Nothing Then
                Values = CType(_Resources.Clone(), String())
            Else
                Values = GetLocalResources(GetCurrentCultureName(), Nothing)
            End If
            Return True
        End Function

        ''' <summary>
        ''' Builds a new table from the built-in defaults for CultureName, then overwrites each slot
        ''' whose name in Names parses as a ResourceIndex member. Unrecognized names are skipped.
        ''' Values must line up with Names by position. The result becomes the shared table for all
        ''' instances.
        ''' </summary>
        Private Function SetCultureData(ByVal CultureName As String, ByVal Names As String(), ByVal Values As String()) As Boolean Implements Localization.ILocalizationResource.SetCultureData
            Dim Res As String() = GetLocalResources(CultureName, Nothing)
            Dim Index As ResourceIndex
            For i As Integer = 0 To Names.GetUpperBound(0)
                If [Enum].TryParse(Of ResourceIndex)(Names(i), Index) Then
                    Res(CInt(Index)) = Values(i)
                End If
            Next
            _CurrentCultureName = CultureName
            _Resources = Res
            Return True
        End Function

        ''' <summary>
        ''' Switches the shared table to a culture. It prefers the localization section, with
        ''' English defaults filling any gaps. If there is no source or section, or loading returns
        ''' Nothing, it uses the built-in table for that culture, and _CurrentCultureName is set to
        ''' "de" or "en" by the ByRef argument.
        ''' </summary>
        Private Sub SetCurrentCultureName(ByVal CultureName As String) Implements Localization.ILocalizationResource.SetCurrentCultureName
            If _LocalizationBase IsNot Nothing Then
                Dim Section As INI.Section = _LocalizationBase.LoadResourceDataSection(CultureName, GetResourceClassName())
                If Section IsNot Nothing Then
                    ' English is passed as the fallback here, not the requested culture, so
                    ' entries missing from a German section come out in English.
                    _Resources = Localization.LanguageResourceBase.LoadLocalizationFromSection(Section, [Enum].GetNames(GetType(ResourceIndex)), GetLocalResources("en", Nothing))
                    If _Resources IsNot Nothing Then
                        _CurrentCultureName = CultureName
                        Return
                    End If
                End If
            End If
            _Resources = GetLocalResources(CultureName, _CurrentCultureName)
        End Sub
#End Region

#Region "Local Class Enums"
        ''' <summary>
        ''' Names the operation currently running. ErrHandler and the error creator strings use it.
        ''' None (-1) means no operation is active; the others count up from New = 0. For example,
        ''' ReadSTRING is 6, so a creator written with CInt reads "TiffStruct/6".
        ''' </summary>
        Private Enum TiffFunction As Integer
            None = -1
            [New]
            Data
            IFDStart
            Resize
            Read
            Write
            ReadSTRING
            ReadBYTE
            ReadSHORT
            ReadLONG
            ReadRATIONAL
            ReadSSHORT
            ReadSLONG
            ReadSRATIONAL
            ReadFLOAT
            ReadDOUBLE
            ReadUTF8
            WriteSTRING
            WriteBYTE
            WriteSHORT
            WriteLONG
            WriteRATIONAL
            WriteSSHORT
            WriteSLONG
            WriteSRATIONAL
            WriteFLOAT
            WriteDOUBLE
            WriteUTF8
            ErrorMerge
        End Enum
#End Region

#Region " Local Error Handler "
        ''' <summary>
        ''' Installed as the Binary's error callback. While an operation is active (_FunctionNo
        ''' above None), it rewrites the error's Creator into a path such as
        ''' "TiffStruct/Read/&lt;original creator&gt;", raises it into this object's container, and
        ''' returns False. When no operation is active it forwards nothing and returns True.
        ''' </summary>
        Private Function ErrHandler(ByVal objError As ErrorSingle) As Boolean
            If _FunctionNo > TiffFunction.None Then
                objError.Creator = Me.GetType.Name & "/" & _FunctionNo.ToString & "/" & objError.Creator
                [Error].Raise(objError)
                Return False
            End If
            Return True
        End Function
#End Region

        ''' <summary>
        ''' Public container that collects every error this wrapper records, including those
        ''' forwarded from the Binary by ErrHandler. Callers inspect it after a False or default
        ''' return value.
        ''' </summary>
        Public [Error] As New ErrorContainer("TiffStruct")

        ''' <summary>
        ''' Starts as None. Methods set it on entry; Read, Write, IFDStart and Resize reset it in
        ''' Finally or at the end. It is per-instance state, so concurrent calls on one instance
        ''' would overwrite each other's tag.
        ''' </summary>
        Private _FunctionNo As TiffFunction = TiffFunction.None

        Private mv_Tiff As Binary ' TIFF-File in Memory
        Private mv_Init As Boolean = False ' TRUE if mv_Tiff is initialized, otherwise False

        Private mv_IDNumber As UInt16 = 42 ' IDNumber ex. "42" for Tiff
        Private mv_IDName As String = "Tiff" ' IDName ex. "Tiff" is IDNumber in file "42"
        ''' <summary>
        ''' True when the buffer holds IFD data without a TIFF header. IFDStart then returns
        ''' mv_bIFDOnlyIFDStart instead of reading header offset 4.
        ''' </summary>
        Private mv_bIFDOnly As Boolean
        ''' <summary>
        ''' Offset of the first IFD inside an IFD-only buffer. It is used only when mv_bIFDOnly is
        ''' True.
        ''' </summary>
        Private mv_bIFDOnlyIFDStart As UInt32 = 0

#Region " Constructor and Create Functions "
        ''' <summary>
        ''' Creates a new in-memory little-endian TIFF header: "II" at offset 0 and 42 at offset 2.
        ''' Bytes 4 to 7, where IFDStart reads the first IFD offset, are left as Resize provides
        ''' them.
        ''' </summary>
        Public Sub New()
            _FunctionNo = TiffFunction.New
            mv_Tiff = New Binary(Nothing, "II")
            mv_Tiff.Error.InstallErrhandler(AddressOf ErrHandler)

            ' The buffer must be sized to 8 before the setters run, so that offsets 0 to 3 exist
            ' to write into.
            mv_Tiff.Resize(8)
            mv_Tiff.setString(0, "II", -1)
            mv_Tiff.setUShort(2, 42)
            mv_Init = True

            _FunctionNo = TiffFunction.None
        End Sub

        ''' <summary>
        ''' Wraps a buffer that holds only IFD data. The header is not examined, and IFDStart comes
        ''' from the argument. When IDName is null or empty, the Binary's own Name is used. When
        ''' bIFDOnly is False the whole body is skipped: no buffer is attached, no handler is
        ''' installed, and mv_Init stays False.
        ''' </summary>
        Public Sub New(ByVal Binary As Binary, ByVal IDName As String, ByVal bIFDOnly As Boolean, Optional ByVal IFDStart As UInt32 = 0)
            If bIFDOnly Then
                _FunctionNo = TiffFunction.New
                mv_Tiff = Binary
                mv_Tiff.Error.InstallErrhandler(AddressOf ErrHandler)
                mv_IDName = IDName
                If String.IsNullOrEmpty(mv_IDName) Then mv_IDName = mv_Tiff.Name
                mv_bIFDOnly = True
                mv_bIFDOnlyIFDStart = IFDStart
                mv_Init = True
                _FunctionNo = TiffFunction.None
            End If
        End Sub

        ''' <summary>
        ''' Wraps an existing buffer that starts with a TIFF-style header, and checks the two-byte
        ''' ID at offset 2 against ID (42 for TIFF by default). mv_Init becomes True only when that
        ''' ID matches under the byte order read from the file or under the flipped order. A buffer
        ''' of 8 bytes or fewer leaves mv_Init False without recording an error.
        ''' </summary>
        Public Sub New(ByVal Binary As Binary, Optional ByVal ID As UInt16 = 42, Optional ByRef IDName As String = "Tiff")
            _FunctionNo = TiffFunction.New
            mv_IDNumber = ID

            mv_IDName = IDName
            mv_Tiff = Binary
            mv_Tiff.Error.InstallErrhandler(AddressOf ErrHandler)

            Dim s As Integer = mv_Tiff.Count
            ' Requires more than 8 bytes, that is, the full 8-byte header plus at least one more
            ' byte.
            If s > 8 Then
                ' Takes the byte order straight from the first two bytes. "II" or "MM" selects
                ' little- or big-endian reading for the ID check that follows.
                mv_Tiff.ByteOrder = mv_Tiff.getString(0, 2)
                If mv_Tiff.getUShort(2) <> mv_IDNumber Then
                    ' Records a byte-order error (3) with the ID value actually read, then retries
                    ' with the opposite byte order before giving up.
                    [Error].Raise(3, mv_IDName & ": " & _Resources(3), Me.GetType.Name & "/" & CInt(_FunctionNo),
                        mv_Tiff.getUShort(2))
                    ' Flips the marker by toggling bit 2 of its first character. "I" (73) Xor 4 is
                    ' "M" (77) and back, so "II" becomes "MM" and "MM" becomes "II".
                    mv_Tiff.ByteOrder = New String(ChrW(Asc(mv_Tiff.ByteOrder) Xor 4), 2)
                    If mv_Tiff.getUShort(2) <> mv_IDNumber Then
                        ' The ID still does not match after the flip, so a header-type error (2)
                        ' is recorded and mv_Init stays False. The byte order is left flipped.
                        [Error].Raise(2, System.String.Format(_Resources(CInt(ResourceIndex.HeaderType)), mv_IDName), Me.GetType.Name & "/" & CInt(_FunctionNo),
                        mv_Tiff.getUShort(2))
                    Else
                        mv_Init = True
                    End If
                Else
                    mv_Init = True
                End If
            End If
            _FunctionNo = TiffFunction.None
        End Sub

        ''' <summary>
        ''' Wraps a buffer without reading any header, forcing the byte order to "MM" or "II" and
        ''' fixing the ID number at 42. Any ByteOrder value other than "MM", including Nothing,
        ''' selects little-endian "II". mv_Init is always set True here.
        ''' </summary>
        Friend Sub New(ByVal Binary As Binary, ByVal ByteOrder As String, Optional ByVal ID$ = "")
            _FunctionNo = TiffFunction.New
            mv_IDNumber = 42
            mv_IDName = ID
            mv_Tiff = Binary
            mv_Tiff.Error.InstallErrhandler(AddressOf ErrHandler)

            Select Case ByteOrder
                Case "MM"
                    mv_Tiff.ByteOrder = ByteOrder
                Case Else
                    mv_Tiff.ByteOrder = "II"
            End Select
            mv_Init = True
            _FunctionNo = TiffFunction.None
        End Sub
#End Region

#Region " General-Functions "
        ''' <summary>
        ''' Hands out the underlying buffer. It first removes this wrapper's error handler from the
        ''' Binary, so errors raised on the returned buffer from then on are no longer forwarded
        ''' into this object's Error container.
        ''' </summary>
        Public Function Data() As Binary
            _FunctionNo = TiffFunction.Data
            mv_Tiff.Error.ClearErrhandler()
            _FunctionNo = TiffFunction.None
            Return mv_Tiff
        End Function

        Public Property IDNumber As UInt16
            Get
                _FunctionNo = TiffFunction.None
                Return mv_IDNumber
            End Get
            Set(ByVal value As UInt16)
                _FunctionNo = TiffFunction.None
                mv_IDNumber = value
            End Set
        End Property

        Public Property IDName As String
            Get
                _FunctionNo = TiffFunction.None
                Dim s As String = mv_IDName
                Return s
            End Get
            Set(ByVal value As String)
                _FunctionNo = TiffFunction.None
                mv_IDName = value
            End Set
        End Property

        ''' <summary>
        ''' Gives the offset of the first IFD. In IFD-only mode this is the value passed to the
        ''' constructor. Otherwise it is the 4-byte value at header offset 4, read in the buffer's
        ''' current byte order.
        ''' </summary>
        Public ReadOnly Property IFDStart As UInt32
            Get
                _FunctionNo = TiffFunction.IFDStart
                Try
                    If mv_bIFDOnly Then
                        Return mv_bIFDOnlyIFDStart
                    Else
                        Return mv_Tiff.getUInteger(4)
                    End If
                Finally
                    _FunctionNo = TiffFunction.None
                End Try
            End Get
        End Property

        Public Property ByteOrder() As String
            Get
                _FunctionNo = TiffFunction.None
                Return mv_Tiff.ByteOrder
            End Get
            Set(ByVal bo As String)
                _FunctionNo = TiffFunction.None
                mv_Tiff.ByteOrder = bo
            End Set
        End Property

        ''' <summary>
        ''' Grows or shrinks the underlying buffer. While the call runs, _FunctionNo is Resize, so
        ''' any error the Binary raises is forwarded tagged with "Resize".
        ''' </summary>
        Public Sub Resize(ByVal Size As UInt32)
            _FunctionNo = TiffFunction.Resize
            mv_Tiff.Resize(Size)
            _FunctionNo = TiffFunction.None
        End Sub

        ''' <summary>
        ''' Returns the buffer's byte count without touching _FunctionNo.
        ''' </summary>
        Public Function Size() As UInt32
            Return mv_Tiff.Count
        End Function

        ''' <summary>
        ''' Reads Count values of the given TIFF type starting at Position. When Count is 1 it
        ''' returns a single value; otherwise it returns an array of that type. Rational types come
        ''' back as Bruch_UINT or Bruch_INT built from numerator and denominator words. On any
        ''' failure it records an error and returns Nothing. The Finally block restores _FunctionNo
        ''' whichever path returns.
        ''' </summary>
        Public Function Read(ByVal Typ As TIFF_IFDType, ByVal Position As UInt32, Optional ByVal Count As UInt32 = 1) As Object
            Dim tmp As UInt32
            _FunctionNo = TiffFunction.Read
            Try
                ' Every case needs an initialized buffer, a non-zero Count and a start no further
                ' than the buffer size. Failing this skips the Select and goes to the error
                ' reporting below.
                If mv_Init AndAlso Count > 0 AndAlso Position >= 0 AndAlso Position <= mv_Tiff.Count Then
                    Select Case Typ
                        Case TIFF_IFDType.UNDEFINED, TIFF_IFDType.BYTE
                            ' Each case checks the last byte index the read would reach: Position
                            ' plus Count times the type width, minus 1. Exit Select drops to the
                            ' error reporting rather than returning.
                            If Position + Count - 1 > mv_Tiff.Count Then Exit Select
                            If Count = 1 Then
                                Return mv_Tiff.getByte(Position)
                            Else
                                Return mv_Tiff.getByteArray(Position, Count)
                            End If
                        Case TIFF_IFDType.STRING
                            If Position + Count - 1 > mv_Tiff.Count Then Exit Select
                            Return mv_Tiff.getString(Position, Count)
                        Case TIFF_IFDType.STRING_UTF8
                            If Position + Count - 1 > mv_Tiff.Count Then Exit Select
                            Return mv_Tiff.getString(System.Text.Encoding.UTF8, Position, Count)
                        Case TIFF_IFDType.SHORT
                            ' For two-byte types the width is applied by shifting: Count << 1 is
                            ' Count times 2. For example, Position 10 and Count 3 give 10 + 6 - 1
                            ' = 15 as the last byte checked.
                            If Position + (Count << 1) - 1 > mv_Tiff.Count Then Exit Select
                            Select Case Count
                                Case 1
                                    Return mv_Tiff.getUShort(Position)
                                Case Else
                                    Return mv_Tiff.getUShortArray(Position, Count)
                            End Select
                        Case TIFF_IFDType.LONG
                            If Position + (Count << 2) - 1 > mv_Tiff.Count Then Exit Select
                            Select Case Count
                                Case 1
                                    Return mv_Tiff.getUInteger(Position)
                                Case Else
                                    Return mv_Tiff.getUIntegerArray(Position, Count)
                            End Select
                        Case TIFF_IFDType.RATIONAL
                            ' Rationals take 8 bytes each, Count << 3. For example, Count 2 at
                            ' Position 100 gives 100 + 16 - 1 = 115.
                            If Position + (Count << 3) - 1 > mv_Tiff.Count Then Exit Select
                            Select Case Count
                                Case 1
                                    Return New Bruch_UINT(mv_Tiff.getUInteger(Position), mv_Tiff.getUInteger(Position + 4))
                                Case Else
                                    ' Builds the array by reading numerator and denominator pairs,
                                    ' stepping Position by 8 each time. For example, Count 2 at
                                    ' 100 reads 100/104 and then 108/112.
                                    Dim cni(Count - 1) As Bruch_UINT
                                    Dim j As Integer
                                    For j = 0 To Count - 1
                                        cni(j) = New Bruch_UINT(mv_Tiff.getUInteger(Position), mv_Tiff.getUInteger(Position + 4))
                                        Position += 8
                                    Next
                                    Return cni
                            End Select
                        Case TIFF_IFDType.SBYTE
                            If Position + Count - 1 > mv_Tiff.Count Then Exit Select
                            If Count = 1 Then
                                Return mv_Tiff.getSByte(Position)
                            Else
                                Return mv_Tiff.getSByteArray(Position, Count)
                            End If
                        Case TIFF_IFDType.SSHORT
                            If Position + (Count << 1) - 1 > mv_Tiff.Count Then Exit Select
                            Select Case Count
                                Case 1
                                    Return mv_Tiff.getShort(Position)
                                Case Else
                                    Return mv_Tiff.getShortArray(Position, Count)
                            End Select
                        Case TIFF_IFDType.SLONG ' 9
                            If Position + (Count << 2) - 1 > mv_Tiff.Count Then Exit Select
                            Select Case Count
                                Case 1
                                    Return mv_Tiff.getInteger(Position)
                                Case Else
                                    Return mv_Tiff.getIntegerArray(Position, Count)
                            End Select
                        Case TIFF_IFDType.SRATIONAL
                            If Position + (Count << 3) - 1 > mv_Tiff.Count Then Exit Select
                            Select Case Count
                                Case 1
                                    Return New Bruch_INT(mv_Tiff.getInteger(Position), mv_Tiff.getInteger(Position + 4))
                                Case Else
                                    Dim cni(Count - 1) As Bruch_INT
                                    Dim j As Integer
                                    For j = 0 To Count - 1
                                        cni(j) = New Bruch_INT(mv_Tiff.getInteger(Position), mv_Tiff.getInteger(Position + 4))
                                        Position += 8
                                    Next
                                    Return cni
                            End Select
                        Case TIFF_IFDType.FLOAT
                            If Position + (Count << 2) - 1 > mv_Tiff.Count Then Exit Select
                            Select Case Count
                                Case 1
                                    Return mv_Tiff.getSingle(Position)
                                Case Else
                                    Return mv_Tiff.getSingleArray(Position, Count)
                            End Select
                        Case TIFF_IFDType.DOUBLE
                            If Position + (Count << 3) - 1 > mv_Tiff.Count Then Exit Select
                            Select Case Count
                                Case 1
                                    Return mv_Tiff.getDouble(Position)
                                Case Else
                                    Return mv_Tiff.getDoubleArray(Position, Count)
                            End Select
                        Case TIFF_IFDType.IFD ' = 13 ' unsigned 4 bytes (1-Number)
                            If Position + (Count << 2) - 1 > mv_Tiff.Count Then Exit Select
                            Select Case Count
                                Case 1
                                    Return mv_Tiff.getUInteger(Position)
                                Case Else
                                    Return mv_Tiff.getUIntegerArray(Position, Count)
                            End Select
                        ' A None type yields Nothing without recording an error.
                        Case TIFF_IFDType.None
                            Return Nothing
                        ' Any other type records an unknown-data-type error (7) and returns at
                        ' once, so it does not reach the bounds report below.
                        Case Else
                            [Error].Raise(7, _Resources(7), Me.GetType.Name & "/" & _FunctionNo.ToString, "TIFFTyp: " & Typ.ToString)
                            Return Nothing
                    End Select
                End If
                ' Reached only when a read was skipped or rejected. A zero Count with type None is
                ' accepted silently; every other failure records a read-bounds error (4).
                If Count = 0 Then
                    If Typ = TIFF_IFDType.None Then Return Nothing
                    [Error].Raise(4, _Resources(ResourceIndex.ReadMemoryBounds), Me.GetType.Name & "/" & _FunctionNo.ToString,
                        "TIFFTyp: " & Typ.ToString & "; Position: " & Position.ToString & "; LEN: " & Count.ToString &
                        " (" & CStr(Count * TypeLen(Typ)) & "), " & CStr(tmp) & "; Size: " & CStr(mv_Tiff.Count) & "; " &
                        CStr(tmp - mv_Tiff.Count))
                Else
                    ' Computes the end offset (start plus Count times the type width) for the
                    ' diagnostic text. If that arithmetic or the difference from the size throws,
                    ' the Catch records the same error without the trailing difference.
                    Try
                        tmp = Position + Count * CUInt(TypeLen(Typ))
                        [Error].Raise(4, _Resources(ResourceIndex.ReadMemoryBounds),
                            Me.GetType.Name & "/" & _FunctionNo.ToString,
                            "TIFFTyp: " & Typ.ToString & "; Position: " & Position.ToString & "; LEN: " & Count.ToString &
                            " (" & CStr(Count * TypeLen(Typ)) & "), " & CStr(tmp) & "; Size: " & CStr(mv_Tiff.Count) & "; " &
                            CStr(tmp - mv_Tiff.Count))
                    Catch
                        [Error].Raise(4, _Resources(ResourceIndex.ReadMemoryBounds),
                            Me.GetType.Name & "/" & _FunctionNo.ToString,
                            "TIFFTyp: " & Typ.ToString & "; Position: " & Position.ToString & "; LEN: " & Count.ToString &
                            " (" & CStr(Count * TypeLen(Typ)) & "), " & CStr(tmp) & "; Size: " & CStr(mv_Tiff.Count) & "; ")
                    End Try
                End If
                Return Nothing
            Finally
                _FunctionNo = TiffFunction.None
            End Try
        End Function

        ''' <summary>
        ''' Writes Value as Count items of the given TIFF type at Position. Scalars and arrays are
        ''' told apart with IsArray in most cases. It returns the Binary setter's result, or False
        ''' after recording an error. Conversion failures, such as an array of the wrong element
        ''' type, are caught per case and recorded as system errors (1) with the exception message.
        ''' </summary>
        Public Function Write(ByVal Typ As TIFF_IFDType, ByVal Position As UInt32, ByVal Value As Object,
                              Optional ByVal Count As UInt32 = 1) As Boolean
            _FunctionNo = TiffFunction.Write
            Try
                ' A Value of Nothing, a zero Count or an uninitialized buffer skips the Select and
                ' falls through to the error reporting below.
                If Count > 0 AndAlso Position >= 0 AndAlso mv_Init AndAlso Value IsNot Nothing Then
                    Select Case Typ
                        Case TIFF_IFDType.BYTE, TIFF_IFDType.UNDEFINED
                            If Position + Count - 1 > mv_Tiff.Count Then Exit Select
                            Try
                                ' For bytes, Count is used only in the bounds check. The whole
                                ' array is passed with -1 as the length, so its own length decides
                                ' how many bytes are written.
                                If IsArray(Value) Then
                                    mv_Tiff.setByteArray(Position, CType(Value, Byte()), -1)
                                Else
                                    mv_Tiff.setByte(Position, CByte(Value))
                                End If
                                Return True
                            Catch ex As Exception
                                [Error].Raise(1, ex.Message, Me.GetType.Name & "/" & _FunctionNo.ToString,
                                    Typ.ToString & ";" & CStr(TypeName(Value)))
                                Return False
                            End Try
                        Case TIFF_IFDType.STRING
                            If Position + Count - 1 > mv_Tiff.Count Then Exit Select
                            Try
                                ' Value is converted with ToString, so any object can be written
                                ' as a string. Count is passed on to setString as the length.
                                Return mv_Tiff.setString(Position, Value.ToString, Count)
                            Catch ex As Exception
                                [Error].Raise(1, ex.Message, Me.GetType.Name & "/" & _FunctionNo.ToString,
                                    Typ.ToString & ";" & CStr(TypeName(Value)))
                                Return False
                            End Try
                        Case TIFF_IFDType.STRING_UTF8
                            If Position + Count - 1 > mv_Tiff.Count Then Exit Select
                            Try
                                Return mv_Tiff.setString(System.Text.Encoding.UTF8, Position, Value.ToString, Count)
                            Catch ex As Exception
                                [Error].Raise(1, ex.Message, Me.GetType.Name & "/" & _FunctionNo.ToString,
                                    Typ.ToString & ";" & CStr(TypeName(Value)))
                                Return False
                            End Try
                        Case TIFF_IFDType.SHORT
                            If Position + (Count << 1) - 1 > mv_Tiff.Count Then Exit Select
                            Try
                                If IsArray(Value) Then
                                    Return mv_Tiff.setUShortArray(Position, CType(Value, UInt16()), Count)
                                Else
                                    Return mv_Tiff.setUShort(Position, CType(Value, UInt16))
                                End If
                            Catch ex As Exception
                                [Error].Raise(1, ex.Message, Me.GetType.Name & "/" & _FunctionNo.ToString,
                                    Typ.ToString & ";" & CStr(TypeName(Value)))
                                Return False
                            End Try
                        Case TIFF_IFDType.LONG
                            If Position + (Count << 2) - 1 > mv_Tiff.Count Then Exit Select
                            Try
                                If IsArray(Value) Then
                                    Return mv_Tiff.setUIntegerArray(Position, CType(Value, UInt32()), Count)
                                Else
                                    Return mv_Tiff.setUInteger(Position, CType(Value, UInt32))
                                End If
                            Catch ex As Exception
                                [Error].Raise(1, ex.Message, Me.GetType.Name & "/" & _FunctionNo.ToString,
                                    Typ.ToString & ";" & CStr(TypeName(Value)))
                                Return False
                            End Try
                        Case TIFF_IFDType.RATIONAL
                            If Position + (Count << 3) - 1 > mv_Tiff.Count Then Exit Select
                            Try
                                Dim b As Boolean = True ' Return Value
                                If IsArray(Value) Then
                                    Dim i As Integer
                                    ' Writes Count pairs from a Bruch_UINT array, 8 bytes apart.
                                    ' The result is True only if every setUInteger call returned
                                    ' True. An array shorter than Count throws and ends in the
                                    ' Catch.
                                    For i = 0 To Count - 1
                                        b = b And mv_Tiff.setUInteger(Position, CType(Value, Bruch_UINT())(i).Numerator)
                                        b = b And mv_Tiff.setUInteger(Position + 4, CType(Value, Bruch_UINT())(i).Denominator)
                                        Position += 8
                                    Next
                                Else
                                    b = b And mv_Tiff.setUInteger(Position, CType(Value, Bruch_UINT).Numerator)
                                    b = b And mv_Tiff.setUInteger(Position + 4, CType(Value, Bruch_UINT).Denominator)
                                End If
                                Return b
                            Catch ex As Exception
                                [Error].Raise(1, ex.Message, Me.GetType.Name & "/" & _FunctionNo.ToString,
                                    Typ.ToString & ";" & CStr(TypeName(Value)))
                                Return False
                            End Try
                        Case TIFF_IFDType.SBYTE
                            If Position + Count - 1 > mv_Tiff.Count Then Exit Select
                            Try
                                If IsArray(Value) Then
                                    Return mv_Tiff.setSByteArray(Position, CType(Value, SByte()), Count)
                                Else
                                    Return mv_Tiff.setSByte(Position, CSByte(Value))
                                End If
                            Catch ex As Exception
                                [Error].Raise(1, ex.Message, Me.GetType.Name & "/" & _FunctionNo.ToString,
                                    Typ.ToString & ";" & CStr(TypeName(Value)))
                                Return False
                            End Try
                        Case TIFF_IFDType.SSHORT
                            If Position + (Count << 1) - 1 > mv_Tiff.Count Then Exit Select
                            Try
                                If IsArray(Value) Then
                                    Return mv_Tiff.setShortArray(Position, CType(Value, Int16()), Count)
                                Else
                                    Return mv_Tiff.setShort(Position, CType(Value, Int16))
                                End If
                            Catch ex As Exception
                                [Error].Raise(1, ex.Message, Me.GetType.Name & "/" & _FunctionNo.ToString,
                                    Typ.ToString & ";" & CStr(TypeName(Value)))
                                Return False
                            End Try
                        Case TIFF_IFDType.SLONG
                            If Position + (Count << 2) - 1 > mv_Tiff.Count Then Exit Select
                            Try
                                If IsArray(Value) Then
                                    Return mv_Tiff.setIntegerArray(Position, CType(Value, Int32()), Count)
                                Else
                                    Return mv_Tiff.setInteger(Position, CType(Value, Int32))
                                End If
                            Catch ex As Exception
                                [Error].Raise(1, ex.Message, Me.GetType.Name & "/" & _FunctionNo.ToString,
                                    Typ.ToString & ";" & CStr(TypeName(Value)))
                                Return False
                            End Try
                        Case TIFF_IFDType.SRATIONAL
                            If Position + (Count << 3) - 1 > mv_Tiff.Count Then Exit Select
                            Try
                                Dim b As Boolean = True ' Return Value
                                If IsArray(Value) Then
                                    Dim i As Integer
                                    For i = 0 To Count - 1
                                        b = b And mv_Tiff.setInteger(Position, CType(Value, Bruch_INT())(i).Numerator)
                                        b = b And mv_Tiff.setInteger(Position + 4, CType(Value, Bruch_INT())(i).Denominator)
                                        Position += 8
                                    Next
                                Else
                                    b = b And mv_Tiff.setInteger(Position, CType(Value, Bruch_INT).Numerator)
                                    b = b And mv_Tiff.setInteger(Position + 4, CType(Value, Bruch_INT).Denominator)
                                End If
                                Return b
                            Catch ex As Exception
                                [Error].Raise(1, ex.Message, Me.GetType.Name & "/" & _FunctionNo.ToString,
                                    Typ.ToString & ";" & CStr(TypeName(Value)))
                                Return False
                            End Try
                        Case TIFF_IFDType.FLOAT
                            If Position + (Count << 2) - 1 > mv_Tiff.Count Then Exit Select
                            Try
                                If IsArray(Value) Then
                                    Return mv_Tiff.setSingleArray(Position, CType(Value, Single()), Count)
                                Else
                                    Return mv_Tiff.setSingle(Position, CSng(Value))
                                End If
                            Catch ex As Exception
                                [Error].Raise(1, ex.Message, Me.GetType.Name & "/" & _FunctionNo.ToString,
                                    Typ.ToString & ";" & CStr(TypeName(Value)))
                                Return False
                            End Try
                        Case TIFF_IFDType.DOUBLE
                            If Position + (Count << 3) - 1 > mv_Tiff.Count Then Exit Select
                            Try
                                If IsArray(Value) Then
                                    Return mv_Tiff.setDoubleArray(Position, CType(Value, Double()), Count)
                                Else
                                    Return mv_Tiff.setDouble(Position, CDbl(Value))
                                End If
                            Catch ex As Exception
                                [Error].Raise(1, ex.Message, Me.GetType.Name & "/" & _FunctionNo.ToString,
                                    Typ.ToString & ";" & CStr(TypeName(Value)))
                                Return False
                            End Try
                        Case TIFF_IFDType.IFD
                            If Position + (Count << 2) - 1 > mv_Tiff.Count Then Exit Select
                            Try
                                ' Here scalar or array is chosen by Count, not IsArray. So Count 1
                                ' needs a single UInt32, and larger counts need a UInt32 array.
                                If Count = 1 Then
                                    Return mv_Tiff.setUInteger(Position, CType(Value, UInt32))
                                Else
                                    Return mv_Tiff.setUIntegerArray(Position, CType(Value, UInt32()), Count)
                                End If
                            Catch ex As Exception
                                [Error].Raise(1, ex.Message, Me.GetType.Name & "/" & _FunctionNo.ToString,
                                    Typ.ToString & ";" & CStr(TypeName(Value)))
                                Return False
                            End Try
                        ' An unknown type, including None, records error 7. It does not return
                        ' here, so execution continues to the error reporting below, which also
                        ' records a write-bounds error (5).
                        Case Else
                            [Error].Raise(7, _Resources(7), Me.GetType.Name & "/" & _FunctionNo.ToString,
                                "TIFFTyp: " & Typ.ToString)
                    End Select
                End If
                ' A zero Count records the zero-length error (6). Every other failed write records
                ' a write-bounds error (5) with the computed end offset and the buffer size.
                If Count = 0 Then
                    [Error].Raise(6, _Resources(6), Me.GetType.Name & "/" & _FunctionNo.ToString,
                                   "TIFFTyp: " & Typ.ToString & "; Position: " & Position.ToString)
                Else
                    ' The end offset is computed in signed Integer, so Position and Count are
                    ' converted with CInt before multiplying by the type width.
                    Dim i As Integer = CInt(Position) + CInt(Count) * TypeLen(Typ)
                    [Error].Raise(5, _Resources(5), Me.GetType.Name & "/" & _FunctionNo.ToString,
                        "TIFFTyp: " & Typ.ToString &
                        "; Position: " & Position.ToString & "; LEN: " & Count.ToString &
                        " (" & CStr(Count * TypeLen(Typ)) & "), " & CStr(i) & "; Size: " &
                        CStr(mv_Tiff.Count) & "; " & CStr(i - mv_Tiff.Count))
                End If
                Return False
            Finally
                _FunctionNo = TiffFunction.None
            End Try
        End Function
#End Region

#Region " ReadFunctions "
        ''' <summary>
        ''' Reads a string at Position. With Count -1 it reads a zero-terminated string through
        ''' getASCIIZ, which needs only Position inside the buffer. Any other Count reads exactly
        ''' that many bytes. Out-of-range input records a read-bounds error (4) and returns "".
        ''' _FunctionNo is set on entry but is not reset on exit.
        ''' </summary>
        Public Function ReadSTRING(ByVal Position As UInt32, Optional ByVal Count As Integer = -1) As String
            _FunctionNo = TiffFunction.ReadSTRING
            Select Case Count
                Case -1
                    If Position >= 0 AndAlso Position < mv_Tiff.Count Then
                        Return mv_Tiff.getASCIIZ(Position, 0)
                    Else
                        [Error].Raise(4, _Resources(4), Me.GetType.Name & "/" & CInt(_FunctionNo),
                             Position.ToString & ";" & Count.ToString)
                    End If
                Case Else
                    ' The last byte index, Position + Count - 1, may equal the buffer size and
                    ' still pass this check.
                    If Position >= 0 AndAlso Position + Count - 1 <= mv_Tiff.Count Then
                        Return mv_Tiff.getString(Position, Count)
                    Else
                        [Error].Raise(4, _Resources(4), Me.GetType.Name & "/" & CInt(_FunctionNo),
                             Position.ToString & ";" & Count.ToString)
                    End If
            End Select
            Return ""
        End Function

        ''' <summary>
        ''' Same rules as ReadSTRING, but bytes are decoded as UTF-8. So Count counts bytes, not
        ''' characters.
        ''' </summary>
        Public Function ReadUTF8(ByVal Position As UInt32, Optional ByVal Count As Integer = -1) As String
            _FunctionNo = TiffFunction.ReadUTF8
            Select Case Count
                Case -1
                    If Position >= 0 AndAlso Position < mv_Tiff.Count Then
                        Return mv_Tiff.getASCIIZ(System.Text.Encoding.UTF8, Position, 0)
                    Else
                        [Error].Raise(4, _Resources(4), Me.GetType.Name & "/" & CInt(_FunctionNo),
                             Position.ToString & ";" & Count.ToString)
                    End If
                Case Else
                    If Position >= 0 AndAlso Position + Count - 1 <= mv_Tiff.Count Then
                        Return mv_Tiff.getString(System.Text.Encoding.UTF8, Position, Count)
                    Else
                        [Error].Raise(4, _Resources(4), Me.GetType.Name & "/" & CInt(_FunctionNo),
                             Position.ToString & ";" & Count.ToString)
                    End If
            End Select
            Return ""
        End Function

        ''' <summary>
        ''' Reads one byte. Position must be an existing index, below the buffer size, or a
        ''' read-bounds error is recorded and 0 is returned.
        ''' </summary>
        Public Function ReadBYTE(ByVal Position As UInt32) As Byte
            _FunctionNo = TiffFunction.ReadBYTE
            If Position >= 0 AndAlso Position < mv_Tiff.Count Then
                Return mv_Tiff.getByte(Position)
            Else
                [Error].Raise(4, _Resources(4), Me.GetType.Name & "/" & CInt(_FunctionNo), Position.ToString)
            End If
            Return 0
        End Function

        Public Function ReadSHORT(ByVal Position As UInt32) As UInt16
            _FunctionNo = TiffFunction.ReadSHORT
            ' Both bytes must lie inside the buffer. With 10 bytes, Position 8 (bytes 8 and 9)
            ' passes and Position 9 fails. The same pattern with +3 and +7 guards the 4- and
            ' 8-byte reads below.
            If Position >= 0 AndAlso Position + 1 < mv_Tiff.Count Then
                Return mv_Tiff.getUShort(Position)
            Else
                [Error].Raise(4, _Resources(4), Me.GetType.Name & "/" & CInt(_FunctionNo), Position.ToString)
            End If
            Return 0
        End Function

        Public Function ReadLONG(ByVal Position As UInt32) As UInt32
            _FunctionNo = TiffFunction.ReadLONG
            If Position >= 0 AndAlso Position + 3 < mv_Tiff.Count Then
                Return mv_Tiff.getUInteger(Position)
            Else
                [Error].Raise(4, _Resources(4), Me.GetType.Name & "/" & CInt(_FunctionNo), Position.ToString)
            End If
            Return 0
        End Function

        ''' <summary>
        ''' Reads a numerator and denominator as two unsigned 4-byte words at Position and Position
        ''' + 4. Out of range, it records error 4 and returns a default Bruch_UINT.
        ''' </summary>
        Public Function ReadRATIONAL(ByVal Position As UInt32) As Bruch_UINT
            _FunctionNo = TiffFunction.ReadRATIONAL
            If Position >= 0 AndAlso Position + 7 < mv_Tiff.Count Then
                Dim a As UInt32 = mv_Tiff.getUInteger(Position)
                Return New Bruch_UINT(a, mv_Tiff.getUInteger(Position + 4))
            Else
                [Error].Raise(4, _Resources(4), Me.GetType.Name & "/" & CInt(_FunctionNo), Position.ToString)
            End If
            Return New Bruch_UINT
        End Function

        ''' <summary>
        ''' Signed counterpart of ReadSHORT. On a bounds failure it returns 0, so 0 is ambiguous and
        ''' Error must be checked.
        ''' </summary>
        Public Function ReadSSHORT(ByVal Position As UInt32) As Int16
            _FunctionNo = TiffFunction.ReadSSHORT
            If Position >= 0 AndAlso Position + 1 < mv_Tiff.Count Then
                Return mv_Tiff.getShort(Position)
            Else
                [Error].Raise(4, _Resources(4), Me.GetType.Name & "/" & CInt(_FunctionNo), Position.ToString)
            End If
            Return 0
        End Function

        Public Function ReadSLONG(ByVal Position As UInt32) As Int32
            _FunctionNo = TiffFunction.ReadSLONG
            If Position >= 0 AndAlso Position + 3 < mv_Tiff.Count Then
                Return mv_Tiff.getInteger(Position)
            Else
                [Error].Raise(4, _Resources(4), Me.GetType.Name & "/" & CInt(_FunctionNo), Position.ToString)
            End If
            Return 0
        End Function

        ''' <summary>
        ''' Reads a signed rational from two signed 4-byte words. Out of range, it returns a default
        ''' Bruch_INT.
        ''' </summary>
        Public Function ReadSRATIONAL(ByVal Position As UInt32) As Bruch_INT
            _FunctionNo = TiffFunction.ReadSRATIONAL
            If Position >= 0 AndAlso Position + 7 < mv_Tiff.Count Then
                Dim a As Int32 = mv_Tiff.getInteger(Position)
                Return New Bruch_INT(a, mv_Tiff.getInteger(Position + 4))
            Else
                [Error].Raise(4, _Resources(4), Me.GetType.Name & "/" & CInt(_FunctionNo), Position)
            End If
            Return New Bruch_INT
        End Function

        ''' <summary>
        ''' The 4 bytes are interpreted as a Single in the buffer's byte order.
        ''' </summary>
        Public Function ReadFLOAT(ByVal Position As UInt32) As Single
            _FunctionNo = TiffFunction.ReadFLOAT
            If Position >= 0 AndAlso Position + 3 < mv_Tiff.Count Then
                Return mv_Tiff.getSingle(Position)
            Else
                [Error].Raise(4, _Resources(4), Me.GetType.Name & "/" & CInt(_FunctionNo), Position.ToString)
            End If
            Return 0
        End Function

        ''' <summary>
        ''' The 8 bytes are interpreted as a Double in the buffer's byte order.
        ''' </summary>
        Public Function ReadDOUBLE(ByVal Position As UInt32) As Double
            _FunctionNo = TiffFunction.ReadDOUBLE
            If Position >= 0 AndAlso Position + 7 < mv_Tiff.Count Then
                Return mv_Tiff.getDouble(Position)
            Else
                [Error].Raise(4, _Resources(4), Me.GetType.Name & "/" & CInt(_FunctionNo), Position.ToString)
            End If
            Return 0
        End Function
#End Region

#Region " WriteFunctions "
        ''' <summary>
        ''' Writes Value with -1 as the length, leaving the byte count to setString. The bounds
        ''' check counts characters of Value, and a failure records a write-bounds error (5) that
        ''' includes the value itself.
        ''' </summary>
        Public Function WriteSTRING(ByVal Position As UInt32, ByVal Value As String) As Boolean
            _FunctionNo = TiffFunction.WriteSTRING
            If Position >= 0 AndAlso Position + Value.Length - 1 < mv_Tiff.Count Then
                Return mv_Tiff.setString(Position, Value, -1)
            Else
                [Error].Raise(5, _Resources(5), Me.GetType.Name & "/" & CInt(_FunctionNo), Position.ToString & ";" & Value)
            End If
            Return False
        End Function

        ''' <summary>
        ''' UTF-8 variant of WriteSTRING. The bounds check uses the character count of Value, not
        ''' the encoded byte count.
        ''' </summary>
        Public Function WriteUTF8(ByVal Position As UInt32, ByVal Value As String) As Boolean
            _FunctionNo = TiffFunction.WriteUTF8
            If Position >= 0 AndAlso Position + Value.Length - 1 < mv_Tiff.Count Then
                Return mv_Tiff.setString(System.Text.Encoding.UTF8, Position, Value, -1)
            Else
                [Error].Raise(5, _Resources(5), Me.GetType.Name & "/" & CInt(_FunctionNo), Position.ToString & ";" & Value)
            End If
            Return False
        End Function

        ''' <summary>
        ''' Writes one byte if Position is an existing index, returning the setter's result.
        ''' Otherwise it records error 5 and returns False.
        ''' </summary>
        Public Function WriteBYTE(ByVal Position As UInt32, ByVal Value As Byte) As Boolean
            _FunctionNo = TiffFunction.WriteBYTE
            If Position >= 0 AndAlso Position < mv_Tiff.Count Then
                Dim b As Boolean = mv_Tiff.setByte(Position, Value)
                Return b
            Else
                [Error].Raise(5, _Resources(5), Me.GetType.Name & "/" & CInt(_FunctionNo), Position.ToString & ";" & Value.ToString)
            End If
            Return False
        End Function

        ''' <summary>
        ''' The two bytes are laid out in the buffer's current byte order. The +1, +3 and +7 checks
        ''' in the following writers follow the same last-byte rule as the readers.
        ''' </summary>
        Public Function WriteSHORT(ByVal Position As UInt32, ByVal Value As UInt16) As Boolean
            _FunctionNo = TiffFunction.WriteSHORT
            If Position >= 0 AndAlso Position + 1 < mv_Tiff.Count Then
                Dim b As Boolean = mv_Tiff.setUShort(Position, Value)
                Return b
            Else
                [Error].Raise(5, _Resources(5), Me.GetType.Name & "/" & CInt(_FunctionNo), Position.ToString & ";" & Value.ToString)
            End If
            Return False
        End Function

        Public Function WriteLONG(ByVal Position As UInt32, ByVal Value As UInt32) As Boolean
            _FunctionNo = TiffFunction.WriteLONG
            If Position >= 0 AndAlso Position + 3 < mv_Tiff.Count Then
                Dim b As Boolean = mv_Tiff.setUInteger(Position, Value)
                Return b
            Else
                [Error].Raise(5, _Resources(5), Me.GetType.Name & "/" & CInt(_FunctionNo), Position.ToString & ";" & Value.ToString)
            End If
            Return False
        End Function

        ''' <summary>
        ''' Writes numerator then denominator as two unsigned 4-byte words. It returns True whatever
        ''' the two setUInteger calls return, once the bounds check passes.
        ''' </summary>
        Public Function WriteRATIONAL(ByVal Position As UInt32, ByVal Value As Bruch_UINT) As Boolean
            _FunctionNo = TiffFunction.WriteRATIONAL
            If Position >= 0 AndAlso Position + 7 < mv_Tiff.Count Then
                mv_Tiff.setUInteger(Position, Value.Numerator)
                mv_Tiff.setUInteger(Position + 4, Value.Denominator)
                Return True
            Else
                [Error].Raise(5, _Resources(5), Me.GetType.Name & "/" & CInt(_FunctionNo), Position.ToString & ";" & Value.ToString)
            End If
            Return False
        End Function

        Public Function WriteSSHORT(ByVal Position As UInt32, ByVal Value As Int16) As Boolean
            _FunctionNo = TiffFunction.WriteSSHORT
            If Position >= 0 AndAlso Position + 1 < mv_Tiff.Count Then
                Dim b As Boolean = mv_Tiff.setShort(Position, Value)
                Return b
            Else
                [Error].Raise(5, _Resources(5), Me.GetType.Name & "/" & CInt(_FunctionNo), Position.ToString & ";" & Value.ToString)
            End If
            Return False
        End Function

        Public Function WriteSLONG(ByVal Position As UInt32, ByVal Value As Int32) As Boolean
            _FunctionNo = TiffFunction.WriteSLONG
            If Position >= 0 AndAlso Position + 3 < mv_Tiff.Count Then
                Dim b As Boolean = mv_Tiff.setInteger(Position, Value)
                Return b
            Else
                [Error].Raise(5, _Resources(5), Me.GetType.Name & "/" & CInt(_FunctionNo), Position.ToString & ";" & Value.ToString)
            End If
            Return False
        End Function

        ''' <summary>
        ''' Position is a signed Integer here, unlike the other writers, so the &gt;= 0 test can
        ''' actually turn away negative offsets.
        ''' </summary>
        Public Function WriteSRATIONAL(ByVal Position As Integer, ByVal Value As Bruch_INT) As Boolean
            _FunctionNo = TiffFunction.WriteSRATIONAL
            If Position >= 0 AndAlso Position + 7 < mv_Tiff.Count Then
                mv_Tiff.setInteger(Position, Value.Numerator)
                mv_Tiff.setInteger(Position + 4, Value.Denominator)
                Return True
            Else
                [Error].Raise(5, _Resources(5), Me.GetType.Name & "/" & CInt(_FunctionNo),
                            Position.ToString & ";" & Value.ToString)
            End If
            Return False
        End Function

        Public Function WriteFLOAT(ByVal Position As UInt32, ByVal Value As Single) As Boolean
            _FunctionNo = TiffFunction.WriteFLOAT
            If Position >= 0 AndAlso Position + 3 < mv_Tiff.Count Then
                Dim b As Boolean = mv_Tiff.setSingle(Position, Value)
                Return b
            Else
                [Error].Raise(5, _Resources(5), Me.GetType.Name & "/" & CInt(_FunctionNo), Position.ToString & ";" & Value.ToString)
            End If
            Return False
        End Function

        Public Function WriteDOUBLE(ByVal Position As UInt32, ByVal Value As Double) As Boolean
            _FunctionNo = TiffFunction.WriteDOUBLE
            If Position >= 0 AndAlso Position + 7 < mv_Tiff.Count Then
                Dim b As Boolean = mv_Tiff.setDouble(Position, Value)
                Return b
            Else
                [Error].Raise(5, _Resources(5), Me.GetType.Name & "/" & CInt(_FunctionNo), Position.ToString & ";" & Value.ToString)
            End If
            Return False
        End Function
#End Region

        ''' <summary>
        ''' Same value as Size, but returned as a signed Integer.
        ''' </summary>
        Public Function Length() As Integer
            _FunctionNo = TiffFunction.None
            Return mv_Tiff.Count
        End Function

        ''' <summary>
        ''' Reports whether a constructor accepted the buffer. Typed Read and Write refuse to work
        ''' while this is False.
        ''' </summary>
        Public Function Init() As Boolean
            _FunctionNo = TiffFunction.None
            Return mv_Init
        End Function

        ''' <summary>
        ''' Moves errors collected on the Binary itself into this object's Error container, then
        ''' empties the Binary's list. Nothing is copied when the Binary has none.
        ''' </summary>
        Public Sub ErrorMerge()
            _FunctionNo = TiffFunction.ErrorMerge
            Dim Count As Integer = Me.mv_Tiff.Error.Count
            If Count > 0 Then
                Me.Error.Add(Me.mv_Tiff.Error)
                Me.mv_Tiff.Error.Clear()
            End If
        End Sub

        ''' <summary>
        ''' Byte width of one item of each TIFF type: 1, 2, 4 or 8, with 0 for None and unknown
        ''' types. In this class it feeds only the end-offset figures in Read and Write error
        ''' messages.
        ''' </summary>
        Private Function TypeLen(ByVal Typ As TIFF_IFDType) As Integer
            Select Case Typ
                Case TIFF_IFDType.BYTE, TIFF_IFDType.UNDEFINED, TIFF_IFDType.SBYTE, TIFF_IFDType.STRING, TIFF_IFDType.STRING_UTF8
                    Return 1
                Case TIFF_IFDType.SHORT, TIFF_IFDType.SSHORT
                    Return 2
                Case TIFF_IFDType.LONG, TIFF_IFDType.SLONG, TIFF_IFDType.IFD, TIFF_IFDType.FLOAT
                    Return 4
                Case TIFF_IFDType.RATIONAL, TIFF_IFDType.SRATIONAL, TIFF_IFDType.DOUBLE
                    Return 8
                Case Else
                    Return 0
            End Select
        End Function

        ''' <summary>
        ''' Peeks at a buffer's header without building a TiffStruct. It returns the two-byte ID at
        ''' offset 2 (42 for a TIFF), or -1 when the buffer has 8 bytes or fewer or does not start
        ''' with "II" or "MM".
        ''' </summary>
        Public Shared Function ReadID(ByVal b As Binary) As Int32
            Dim s As Integer = b.Count
            If s > 8 Then
                Dim ByteOrder$ = b.getString(0, 2)
                ' The empty "II" and "MM" cases accept those markers and fall out of the Select.
                ' Only other markers take the -1 return.
                Select Case ByteOrder
                    Case "II"
                    Case "MM"
                    Case Else
                        Return -1
                End Select
                ' As a side effect, the caller's buffer is left set to the byte order found in its
                ' header.
                b.ByteOrder = ByteOrder
                Return b.getUShort(2)
            End If
            Return -1
        End Function
    End Class
End Namespace

#Region "Help for Development"
'https://www.awaresystems.be/imaging/tiff/tifftags/baseline.html
'http://www.fileformat.info/format/tiff/egff.htm
'https://www.awaresystems.be/imaging/tiff/tifftags/extension.html
'https://www.loc.gov/preservation/digital/formats/fdd/fdd000022.shtml
'http://www.iifa.net/TechDocs/Ressources_De_Conservation/Format_Images/Format_Technology_FT/X3-TIFF6.PDF

'https://www.adobe.io/open/standards/TIFF.html
'https://www.adobe.io/content/dam/udp/en/open/standards/tiff/TIFF6.pdf

'The basic structure of TIFF format: header; IFD; TIFF tags; data; Values can be either above or below the 4-byte boundary.
'https://www.loc.gov/preservation/digital/formats/fdd/fdd000022.shtml
'TIFF files store numeric values in binary format. Numeric data is stored as shorts, which are two bytes, or longs, which are four bytes. The order in which these bytes are stored depends on the processor making the TIFF file. This relates to whether the processor is big-endian or little-endian. Intel processors are little-endian, which means the least significant bytes are stored first. Macintosh processors are big-endian. In big-endian machines, the most significant bytes are stored first. The TIFF header indicates the endian type of the file. An Intel TIFF file begins with the characters "II", which stands for "Intel". A Macintosh TIFF file begins with the characters "MM", which stands for "Motorola." 
#End Region
