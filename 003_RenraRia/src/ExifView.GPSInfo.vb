Imports RenraRia.Types
Imports RenraRia.Picture
Imports RenraRia.Localization

Partial Public Class ExifView
    Implements ILocalizationResource

    ''' <summary>
    ''' GPSInfo links a reference tag and a value tag in the GPS sub-IFD, which is reached through
    ''' the GPSInfoIFDPointer tag of a given IFD. ReadInfo and WriteInfo convert the pair to and
    ''' from a display string, and ReadInfoX and WriteInfoX convert it to and from a GeoCoordinate.
    ''' The write methods create the pointer tag and sub-IFD when they are missing, add any missing
    ''' tag, and raise Dirty after a change. Empty input deletes the pair, and the pointer is
    ''' removed too when the sub-IFD is left empty or holds only VersionID. The GPSType given at
    ''' construction decides which branch each method takes.
    ''' </summary>
    Public Delegate Sub ClearDirtyEventHandler()
    Public Delegate Sub ExifCreateEventHandler()
    Public Delegate Sub ExifDeleteEventHandler()
    Public Delegate Sub IsDirtyEventHandler()

#Region "Member variables - GPS position"
    Private Class GPSInfo
        ''' <summary>
        ''' Position, Height and Direction are handled by ReadInfo and WriteInfo, while Latitude and
        ''' Longitude are handled by ReadInfoX and WriteInfoX. A type outside a method's set yields
        ''' an empty string, Nothing or False, except that a delete request still succeeds.
        ''' </summary>
        Public Enum GPSType As Integer
            Position
            Height
            Direction
            Latitude
            Longitude
        End Enum

        ''' <summary>
        ''' Either tag may be Nothing. The write methods then create it from RefTagNr or ValueTagNr
        ''' and keep it for later calls. MaxValue only sets the width of the degrees field in
        ''' ReadInfo, and the default of 0 gives a width of one character.
        ''' </summary>
        Public Sub New(ByVal ReferenceTag As IFDTag, ByVal ValueTag As IFDTag, ByVal oIFD As IFD, ByVal RefTagNr As GPSTag, ByVal ValueTagNr As GPSTag, ByVal Type As GPSType, Optional ByVal MaxValue As Integer = 0)
            Me._ReferenceTag = ReferenceTag
            Me._ValueTag = ValueTag
            Me._oIFD = oIFD
            Me._RefTagNr = RefTagNr
            Me._ValueTagNr = ValueTagNr
            Me._Type = Type
            Me._MaxValue = MaxValue
        End Sub

        Public Function ReadInfo() As String
            Dim sReturn As String = ""

            ' The loop makes at most one pass and acts as a guard, so a missing value tag returns
            ' an empty string.
            Do Until Me._ValueTag Is Nothing
                'Find GPS type and get the info string
                Select Case Me._Type
                    Case GPSType.Position
                        If Not Me._ReferenceTag Is Nothing Then
                            Select Case Me._ReferenceTag.Tag
                                Case ExifTag.InterOperabilityIndex
                                    ' Only the first character of the trimmed, uppercased
                                    ' reference value is compared, and anything outside the
                                    ' accepted letters becomes the lg("!") fallback.
                                    Dim sTest As String = Left(CStr(Me._ReferenceTag.Value).Trim, 1).ToUpper
                                    Select Case sTest
                                        Case lg("O"), lg("R")
                                            sReturn = Left$(CStr(Me._ReferenceTag.Value).Trim, 1).ToUpper
                                        Case Else
                                            sReturn = lg("!")
                                    End Select
                                Case GPSTag.LongitudeRef
                                    Dim sDir As String = Left(CStr(Me._ReferenceTag.Value).Trim, 1).ToUpper
                                    Select Case sDir
                                        Case lg("V")
                                            sReturn = lg("V")
                                        Case lg("D"), lg("N")
                                            sReturn = lg("N")
                                        Case Else
                                            sReturn = lg("!")
                                    End Select
                                ' For these reference tags sReturn stays empty, so the text begins
                                ' directly with the numeric parts.
                                Case ExifTag.InterOperabilityVersion
                                Case Else
                            End Select
                        Else
                            ' With no reference tag, the prefix comes from the value tag number:
                            ' that number minus 2 equal to 0 or 2 picks one of two fixed letters,
                            ' and any other result picks lg("!").
                            Select Case Me._ValueTagNr - 2
                                Case 0
                                    sReturn = lg("O")
                                Case 2
                                    sReturn = lg("N")
                                Case Else
                                    sReturn = lg("!")
                            End Select
                        End If

                        Select Case Me._ValueTag.Tag
                            Case ExifTag.InterOperabilityVersion, GPSTag.Longitude
                                ' Only entries 0 to 2 are read, as degrees, minutes and seconds,
                                ' and any further entries are ignored. Right$ keeps the last c
                                ' characters, so a number longer than its field loses its leading
                                ' digits.
                                Dim Info As Bruch_UINT() = CType(Me._ValueTag.Value, Bruch_UINT())
                                For i As Integer = 0 To Info.GetUpperBound(0)
                                    Select Case i
                                        Case 0 'Degrees
                                            Dim c As Integer = Me._MaxValue.ToString.Length
                                            ' The field is as wide as MaxValue has digits. For
                                            ' example, MaxValue 180 gives c = 3, and a degrees
                                            ' value of 9 becomes two spaces followed by 9.
                                            sReturn = sReturn & lg("!") & Right$(Space(c) & System.Math.Round(Info(i).ToDouble).ToString, c) & lg("±")
                                        Case 1 'Minutes
                                            sReturn = sReturn & lg("!") & Right$(Space(2) & System.Math.Round(Info(i).ToDouble).ToString, 2) & lg("&")
                                        Case 2 'Seconds
                                            ' Seconds are rounded to two decimals and padded to
                                            ' five characters, so 7.5 becomes two spaces followed
                                            ' by 7.5.
                                            sReturn = sReturn & lg("!") & Right$(Space(5) & System.Math.Round(Info(i).ToDouble, 2).ToString, 5) & lg("#")
                                    End Select
                                Next
                            Case Else
                        End Select
                    Case GPSType.Height
                        ' The height is rounded to two decimals and padded so the integer part
                        ' fills five places. For example, 123.456 becomes 123.46 with two leading
                        ' spaces.
                        Dim dHeight As Double = System.Math.Round(CType(Me._ValueTag.Value, Bruch_UINT).ToDouble, 2)
                        Dim iHeight As Integer = CInt(System.Math.Truncate(dHeight))
                        sReturn = Space(5 - iHeight.ToString.Length) & dHeight.ToString & lg("""Ŭ")
                    Case GPSType.Direction
                        If Not Me._ReferenceTag Is Nothing Then
                            sReturn = Left$(CStr(Me._ReferenceTag.Value).Trim.ToUpper, 1)
                        Else
                            ' With no reference tag the direction letter defaults to lg("L").
                            sReturn = lg("L")
                        End If
                        Dim dDirection As Double = System.Math.Round(CType(Me._ValueTag.Value, Bruch_UINT).ToDouble, 2)
                        Dim iDirection As Integer = CInt(System.Math.Truncate(dDirection))
                        ' The integer part is padded to three places, so 45.5 is written as a
                        ' space followed by 45.5.
                        sReturn = sReturn & lg("!") & Space(3 - iDirection.ToString.Length) & dDirection.ToString
                End Select

                Exit Do
            Loop

            Return sReturn
        End Function

        ''' <summary>
        ''' Nothing is returned when the value tag is missing or the type is neither Latitude nor
        ''' Longitude.
        ''' </summary>
        Public Function ReadInfoX() As GeoCoordinate
            Dim d As GeoCoordinate = Nothing

            Do Until Me._ValueTag Is Nothing
                Select Case Me._Type
                    Case GPSType.Latitude
                        d = New Latitude
                    Case GPSType.Longitude
                        d = New Longitude
                    Case Else
                        Exit Do
                End Select

                Dim Info As Bruch_UINT() = CType(Me._ValueTag.Value, Bruch_UINT())
                For i As Integer = 0 To Info.GetUpperBound(0)
                    Select Case i
                        Case 0 'Degrees
                            ' Whole fractions go through toInteger. Other fractions are converted
                            ' with CType from Double, which rounds to the nearest integer, and
                            ' ties go to the even one.
                            If Info(i).IsInteger() Then d.Degrees = CType(Info(i).toInteger, Int32) Else d.Degrees = CType(Info(i).ToDouble, Int32)
                        Case 1 'Minutes
                            If Info(i).IsInteger() Then d.Minutes = CType(Info(i).toInteger, Int32) Else d.Minutes = CType(Info(i).ToDouble, Int32)
                        Case 2 'Seconds
                            ' Seconds that are not whole are stored through SecondsEx, so their
                            ' fraction is kept.
                            If Info(i).IsInteger() Then d.Seconds = CType(Info(i).toInteger, Int32) Else d.SecondsEx = Info(i).ToDouble
                    End Select
                Next

                If Not Me._ReferenceTag Is Nothing Then
                    Dim sTag As String = Me._ReferenceTag.Value.ToString
                    If Not String.IsNullOrEmpty(sTag) Then
                        ' Only the first character is kept, uppercased. A leading space becomes an
                        ' empty string through TrimEnd.
                        sTag = sTag.Substring(0, 1).ToUpper.TrimEnd(" "c)
                    End If
                    d.Sphere = sTag
                End If

                Exit Do
            Loop
            Return d
        End Function

        ''' <summary>
        ''' Empty input is a delete request. The Height and Direction branches set silent before
        ''' parsing and use Continue Do, so an empty or unparsable number goes round the loop again
        ''' and deletes the pair instead.
        ''' </summary>
        Public Function WriteInfo(ByVal sNewValue As String) As Boolean
            Dim silent As Boolean = False

            Dim Create As Boolean = False

            If String.IsNullOrEmpty(sNewValue) Then silent = True

            Do
                ' Create is True when the pointer already exists. With no pointer there is nothing
                ' to delete, so a delete request returns True without raising Dirty.
                Create = Me._oIFD.TagExists(ExifTag.GPSInfoIFDPointer)
                If Not Create AndAlso silent Then Return True
                If Not Create Then Me._oIFD.TagAdd(ExifTag.GPSInfoIFDPointer, New IFD(""))
                ' The sub-IFD is read back through the pointer tag, so later tag additions go into
                ' the IFD that the pointer holds.
                Dim GPS_SubIFD As IFD = CType(Me._oIFD.Tag(ExifTag.GPSInfoIFDPointer).Value, IFD)

                If silent Then
                    If Not Me._ReferenceTag Is Nothing Then GPS_SubIFD.TagDelete(Me._ReferenceTag.Tag)
                    If Not Me._ValueTag Is Nothing Then GPS_SubIFD.TagDelete(Me._ValueTag.Tag)

                    ' The pointer is dropped when the sub-IFD is empty or holds only VersionID.
                    If GPS_SubIFD.Count = 0 OrElse (GPS_SubIFD.Count = 1 AndAlso GPS_SubIFD.TagExists(GPSTag.VersionID)) Then
                        Me._oIFD.TagDelete(ExifTag.GPSInfoIFDPointer)
                    End If

                    RaiseEvent Dirty()
                    Return True
                End If

                Select Case Me._Type
                    Case GPSType.Position
                        ' The pieces are split on the same lg("!") separator that ReadInfo writes
                        ' between parts. In the first piece, at most one lg("N") is replaced by
                        ' lg("D") without regard to case, and only its first character is stored
                        ' as the reference.
                        Dim Array() As String = Split(sNewValue.Trim, lg("!"))
                        Array(0) = Replace$(Array(0), lg("N"), lg("D"), 1, 1, CompareMethod.Text).ToUpper
                        If Me._ReferenceTag Is Nothing Then Me._ReferenceTag = GPS_SubIFD.TagAdd(CType(Me._RefTagNr, ExifTag), Nothing)
                        Me._ReferenceTag.Value = Left$(Array(0), 1)

                        Dim Info As Bruch_UINT() = New Bruch_UINT(2) {}

                        If Me._ValueTag Is Nothing Then Me._ValueTag = GPS_SubIFD.TagAdd(CType(Me._ValueTagNr, ExifTag), Nothing)
                        ' Each later piece is sorted by the unit marker it contains, so the order
                        ' of pieces does not matter. A piece with no marker is ignored, and a
                        ' piece that fails to convert is skipped.
                        For i As Integer = 1 To Array.GetUpperBound(0)
                            Select Case True
                                Case InStr(Array(i), lg("±")) > 0
                                    Try
                                        Info(0) = New Bruch_UINT(CType(Array(i).Replace(lg("±"), lg("")), Int32))
                                    Catch
                                    End Try
                                Case InStr(Array(i), lg("&")) > 0
                                    Try
                                        Info(1) = New Bruch_UINT(CType(Array(i).Replace(lg("&"), lg("")), Int32))
                                    Catch
                                    End Try
                                Case InStr(Array(i), lg("#")) > 0
                                    Try
                                        Dim d As Double = CType(Array(i).Replace(lg("#"), lg("")), Double)
                                        Dim ip As UInt32 = CType(System.Math.Truncate(d), UInt32)
                                        ' Seconds are stored in hundredths. For example, 12.34
                                        ' gives ip 12 and fp 34, so 1234/100. A negative value
                                        ' makes the UInt32 conversion throw, and the piece is
                                        ' skipped.
                                        Dim fp As UInt32 = CType((d - ip) * 100.0R, UInt32)
                                        Info(2) = New Bruch_UINT((ip * 100UI) + fp, 100UI)
                                    Catch
                                    End Try
                            End Select
                        Next i

                        ' Missing degrees or minutes become 0/1 and missing seconds become 0/100,
                        ' so the stored array always has three entries.
                        For i As Integer = 0 To 1
                            If Info(i) Is Nothing Then Info(i) = New Bruch_UINT(0UI, 1UI)
                        Next

                        If Info(2) Is Nothing Then Info(2) = New Bruch_UINT(0UI, 100UI)
                        Me._ValueTag.Value = Info

                        RaiseEvent Dirty()

                        Return True
                    Case GPSType.Height
                        ' The lg("l") unit marker is removed before parsing. A result such as
                        ' 123.45 is stored as 12345/100, and the reference tag is set to 0.
                        sNewValue = sNewValue.Replace(lg("l"), lg("")).Trim

                        silent = True
                        If String.IsNullOrEmpty(sNewValue) Then Continue Do
                        Try
                            Dim d As Double = CType(sNewValue, Double)
                            Dim ip As UInt32 = CType(System.Math.Truncate(d), UInt32)
                            Dim fp As UInt32 = CType((d - ip) * 100.0R, UInt32)
                            Dim GPS_Info As New Bruch_UINT((ip * 100UI) + fp, 100UI)
                            If Me._ReferenceTag Is Nothing Then Me._ReferenceTag = GPS_SubIFD.TagAdd(CType(Me._RefTagNr, ExifTag), Nothing)
                            Me._ReferenceTag.Value = 0
                            If Me._ValueTag Is Nothing Then Me._ValueTag = GPS_SubIFD.TagAdd(CType(Me._ValueTagNr, ExifTag), Nothing)
                            Me._ValueTag.Value = GPS_Info
                        Catch
                            silent = True
                            Continue Do
                        End Try

                        RaiseEvent Dirty()

                        Return True
                    Case GPSType.Direction
                        ' The first two characters, trimmed, form the reference value, and the
                        ' rest, with lg("±") removed, is the number. For example, a letter, a
                        ' space and then 45.5 stores that letter and 4550/100.
                        Dim sTag As String = Microsoft.VisualBasic.Left$(sNewValue, 2).Trim

                        sNewValue = Mid$(sNewValue, 3).Replace(lg("±"), lg("")).Trim

                        silent = True
                        If String.IsNullOrEmpty(sNewValue) Then Continue Do
                        Try
                            Dim d As Double = CType(sNewValue, Double)
                            Dim ip As UInt32 = CType(System.Math.Truncate(d), UInt32)
                            Dim fp As UInt32 = CType((d - ip) * 100.0R, UInt32)
                            Dim GPS_Info As New Bruch_UINT((ip * 100UI) + fp, 100UI)
                            If Me._ReferenceTag Is Nothing Then Me._ReferenceTag = GPS_SubIFD.TagAdd(CType(Me._RefTagNr, ExifTag), Nothing)
                            Me._ReferenceTag.Value = sTag
                            If Me._ValueTag Is Nothing Then Me._ValueTag = GPS_SubIFD.TagAdd(CType(Me._ValueTagNr, ExifTag), Nothing)
                            Me._ValueTag.Value = GPS_Info
                        Catch
                            silent = True
                            Continue Do
                        End Try

                        RaiseEvent Dirty()

                        Return True
                End Select

                ' The Latitude and Longitude types reach this point and return False without
                ' writing any tag.
                Exit Do
            Loop

            Return False
        End Function

        Public Function WriteInfoX(ByVal Value As GeoCoordinate) As Boolean
            Dim silent As Boolean = False
            Dim Create As Boolean = False

            ' A Nothing or empty coordinate is a delete request. No retry loop is needed here,
            ' because nothing is parsed.
            If Value Is Nothing OrElse Value.IsEmpty() Then silent = True

            Create = Me._oIFD.TagExists(ExifTag.GPSInfoIFDPointer)
            If Not Create AndAlso silent Then Return True
            If Not Create Then Me._oIFD.TagAdd(ExifTag.GPSInfoIFDPointer, New IFD(""))
            Dim GPS_SubIFD As IFD = CType(Me._oIFD.Tag(ExifTag.GPSInfoIFDPointer).Value, IFD)

            If silent Then
                If Not Me._ReferenceTag Is Nothing Then GPS_SubIFD.TagDelete(Me._ReferenceTag.Tag)
                If Not Me._ValueTag Is Nothing Then GPS_SubIFD.TagDelete(Me._ValueTag.Tag)

                If GPS_SubIFD.Count = 0 OrElse (GPS_SubIFD.Count = 1 AndAlso GPS_SubIFD.TagExists(GPSTag.VersionID)) Then
                    Me._oIFD.TagDelete(ExifTag.GPSInfoIFDPointer)
                End If

                RaiseEvent Dirty()
                Return True
            End If

            Select Case Me._Type
                Case GPSType.Latitude, GPSType.Longitude
                    If Me._ReferenceTag Is Nothing Then
                        Me._ReferenceTag = GPS_SubIFD.TagAdd(CType(Me._RefTagNr, ExifTag), Nothing)
                    End If
                    ' The sphere and the rational form of the coordinate are stored as they are
                    ' given, with no further checks in this class.
                    Me._ReferenceTag.Value = Value.Sphere

                    If Me._ValueTag Is Nothing Then
                        Me._ValueTag = GPS_SubIFD.TagAdd(CType(Me._ValueTagNr, ExifTag), Nothing)
                    End If
                    Me._ValueTag.Value = Value.toRational()

                    RaiseEvent Dirty()
                    Return True
            End Select

            Return False
        End Function

        ''' <summary>
        ''' Dirty is raised after each write and after each delete that finds a pointer, but not
        ''' when a delete request finds no pointer at all.
        ''' </summary>
        Public Event Dirty()

        'Properties
        Public ReadOnly Property Type() As GPSType
            Get
                Return _Type
            End Get
        End Property

        Public ReadOnly Property RefTag() As GPSTag
            Get
                Return _RefTagNr
            End Get
        End Property

        Public ReadOnly Property ValueTag() As GPSTag
            Get
                Return _ValueTagNr
            End Get
        End Property

        Public ReadOnly Property MaxValue() As Int32
            Get
                Return _MaxValue
            End Get
        End Property

        'Variables
        Private _oIFD As IFD
        ''' <summary>
        ''' Both tag fields hold references to tags in the sub-IFD. Once a write method creates a
        ''' tag, later writes reuse it instead of adding a new one.
        ''' </summary>
        Private _ReferenceTag As IFDTag
        Private _ValueTag As IFDTag
        ''' <summary>
        ''' These numbers are cast to ExifTag when the tags are created through TagAdd.
        ''' </summary>
        Private _RefTagNr As GPSTag
        Private _ValueTagNr As GPSTag

        Private _Type As GPSType
        ''' <summary>
        ''' The -1 initializer is always replaced by the constructor, which passes 0 when no
        ''' MaxValue is given.
        ''' </summary>
        Private _MaxValue As Int32 = -1
    End Class
#End Region

End Class
