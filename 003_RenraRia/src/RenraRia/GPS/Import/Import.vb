' Reads GPS track files into an in-memory list of Record values, using one abstract base class and
' a reader each for GPX, NMEA and KML text. CreateImport looks at the first one or two lines of a
' file to pick a reader. Each reader's constructor opens the file read-only through the base
' constructor, which then calls the overridden ReadTracks. ReadTracks fills the shared protected
' track list and, when points were found, sorts it by time. Callers query the list through Tracks,
' Count, StartTime and Endtime, and Dispose closes any remaining stream and empties the list.
Imports RenraRia
Imports System.IO

Namespace RenraRia.GPS.Import

    ''' <summary>
    ''' Subclasses supply ReadTracks and Type, while the base class owns the stream, the track list
    ''' and the error text they share.
    ''' </summary>
    Public MustInherit Class Import
        Implements IDisposable

#Region "Import Type"

        ''' <summary>
        ''' Identifies the reader; each subclass returns its own value from Type.
        ''' </summary>
        Public Enum ImportType As Integer
            GPX = 0
            NMEA = 1
            KML = 2
        End Enum

#End Region

        ''' <summary>
        ''' The path of the import file.
        ''' </summary>
        Protected _FileName As String

        ''' <summary>
        ''' The file stream to access the file.
        ''' </summary>
        Protected _FileStream As FileStream = Nothing

        ''' <summary>
        ''' Internal list for all track points.
        ''' </summary>
        Protected _TrackList As New List(Of Record)

        ''' <summary>
        ''' Store the last occurred error.
        ''' </summary>
        Private _LastError As String

        ''' <summary>
        ''' Stores whether this instance is disposed.
        ''' </summary>
        Private _Disposed As Boolean


        ''' <summary>
        ''' Builds an instance without opening a file, so ReadTracks is not called and _FileStream
        ''' stays Nothing.
        ''' </summary>
        Protected Sub New()

        End Sub

        ''' <summary>
        ''' Create a new import instanve and read the specified file.
        ''' </summary>
        ''' <param name="FileName">The full path of the import file.</param>
        Sub New(FileName As String)
            ' Kept for messages such as the parse error text that the XML readers format with it.
            Me._FileName = FileName

            ' An IOException, including a missing file or folder, gets a resource prefix before
            ' its message, and any other failure stores the bare message. Both paths close the
            ' stream and rethrow, so no instance is returned.
            Try
                Me._FileStream = New FileStream(FileName, FileMode.Open, FileAccess.Read)
            Catch ex As IOException
                Me.LastError = GPX.ResourceString(GPX.ResourceIndex.FileNotFound) & ex.Message
                Me.CloseFileStream()
                Throw ex
            Catch ex As Exception
                Me._LastError = ex.Message
                Me.CloseFileStream()
                Throw ex
            End Try

            ' Runs the override inside the base constructor, before the derived constructor body
            ' and derived field initializers, so overrides may rely only on base fields.
            ' _FileStream is open and at its start here.
            Me.ReadTracks()
        End Sub

        ''' <summary>
        ''' Closes the file stream.
        ''' </summary>
        Protected Sub CloseFileStream()
            If Me._FileStream IsNot Nothing Then
                ' Close errors are ignored and the Finally clears the field, so a second call, as
                ' from Dispose, does nothing.
                Try : Me._FileStream.Close() : Catch : End Try
                Try : Me._FileStream.Dispose() : Catch : Finally : Me._FileStream = Nothing : End Try
            End If
        End Sub

        ''' <summary>
        ''' Reads the track points of the specified file.
        ''' </summary>
        Protected MustOverride Sub ReadTracks()

        ''' <summary>
        ''' Gets the type of the import.
        ''' </summary>
        Protected MustOverride ReadOnly Property Type As ImportType


        ''' <summary>
        ''' Gets the last error.
        ''' </summary>
        Public Property LastError As String
            Get
                Return Me._LastError
            End Get
            Set(value As String)
                Me._LastError = value
            End Set
        End Property


        ''' <summary>
        ''' Gets all track points which time stamp is between the specified values.
        ''' </summary>
        Public ReadOnly Property Tracks(Optional Start As DateTime = Nothing,
                                                Optional [End] As DateTime = #12/31/9999 11:59:59 PM#) As List(Of Record)
            Get
                ' Returns a new list of the records whose time lies between Start and End, both
                ' inclusive. An omitted Start is DateTime.MinValue, so by default only the end
                ' bound filters. The stored list is left as it is.
                Return Me._TrackList.FindAll(
                    Function(ByVal arg As Record) arg.Time >= Start AndAlso arg.Time <= [End])
            End Get
        End Property

        ''' <summary>
        ''' Gets the number of the track points.
        ''' </summary>
        Public ReadOnly Property Count As Integer
            Get
                Return Me._TrackList.Count
            End Get
        End Property

        ''' <summary>
        ''' Gets the timestamp when this import begin.
        ''' </summary>
        Public ReadOnly Property StartTime As DateTime
            Get
                ' Relies on the list being sorted by time, so the first entry is the earliest; an
                ' empty list yields DateTime.MinValue.
                Dim c As Integer = Me._TrackList.Count : If c = 0 Then Return Nothing
                Return Me._TrackList(0).Time
            End Get
        End Property

        ''' <summary>
        ''' Gets the timestamp when this import ends.
        ''' </summary>
        Public ReadOnly Property Endtime As DateTime
            Get
                ' An empty list yields DateTime.MaxValue, so an empty import spans MinValue to
                ' MaxValue; otherwise the last, latest entry is used.
                Dim c As Integer = Me._TrackList.Count : If c = 0 Then Return DateTime.MaxValue
                Return Me._TrackList(c - 1).Time
            End Get
        End Property


        ''' <summary>
        ''' Creates a new instance of <see cref="Import"/> from the content of the specified file.
        ''' </summary>
        ''' <param name="FileName">The path to the file.</param>
        Public Shared Function CreateImport(ByVal FileName As String) As Import
            ' Only the first line decides the reader, or the second line after an XML declaration
            ' whose line names no known root; the rest of the file is not checked here.
            Using sr As New StreamReader(FileName)
                Dim Line As String = sr.ReadLine()
                ' The declaration must open the line exactly, with version 1.0 followed by an
                ' encoding attribute; any other first line goes straight to the NMEA test.
                If Line.StartsWith("<?xml version=""1.0"" encoding=""") Then
                    If Line.Contains("<gpx version=""") Then
                        sr.Close()
                        ' The reader is closed before the subclass constructor reopens the file.
                        Return New GPXImport(FileName)
                    ElseIf Line.Contains("<kml xmlns") Then
                        sr.Close()
                        Return New KMLImport(FileName)
                    Else
                        ' Line now holds the second line, and if no root matches, the NMEA test
                        ' below checks that second line.
                        Line = sr.ReadLine()
                        If Line.StartsWith("<gpx xmlns=""") Then
                            sr.Close()
                            Return New GPXImport(FileName)
                        ElseIf Line.StartsWith("<kml xmlns") Then
                            sr.Close()
                            Return New KMLImport(FileName)
                        End If
                    End If
                End If

                ' Only a line that is a $GPRMC sentence selects NMEA; files starting with other
                ' sentences are not recognised.
                If Line.StartsWith("$GPRMC,") Then
                    sr.Close()
                    Return New NMEAImport(FileName)
                End If

                sr.Close()
                ' Unrecognised files give Nothing, so callers must check the result.
                Return Nothing
            End Using
        End Function


        ''' <summary>
        ''' Gets a value that indicates whether this instance is disposed.
        ''' </summary>
        Public ReadOnly Property Disposed() As Boolean
            Get
                Return Me._Disposed
            End Get
        End Property

        ''' <summary>
        ''' Releases resources.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' The flag makes repeated calls do nothing; with disposing False, the stream and the
            ' list are left alone.
            If Not Me.Disposed Then
                If disposing Then
                    Me.CloseFileStream()
                    ' After this, Count is zero and Tracks returns empty lists.
                    Me._TrackList.Clear()
                End If

                ' Note that this is not thread safe.
                Me._Disposed = True
            End If
        End Sub

        ''' <summary>
        ''' Releases all resources used by this instance.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Me.Dispose(True)
            ' Cleanup is already done, so finalization is not needed.
            GC.SuppressFinalize(Me)
        End Sub

    End Class

    Partial Public Class NMEAImport : Inherits Import

        ''' <summary>
        ''' Opening the file and reading the points both happen in the base constructor.
        ''' </summary>
        Sub New(FilePath As String)
            MyBase.New(FilePath)
        End Sub

        Protected Overrides ReadOnly Property Type As ImportType
            Get
                Return ImportType.NMEA
            End Get
        End Property

        ''' <summary>
        ''' Reads the track points of the specified file.
        ''' Position, date and time come from the $GPRMC sentences, the altitude from a $GPGGA sentence of the same time.
        ''' </summary>
        Protected Overrides Sub ReadTracks()
            ' Numbers are parsed with the invariant culture, so '.' is the decimal separator on
            ' every system.
            Dim Inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
            ' Altitudes and RecordIndex are both keyed by the raw time field text. A $GPGGA
            ' altitude therefore joins a $GPRMC record only when both sentences carry identical
            ' time text, and for duplicate times the last sentence wins.
            Dim Altitudes As New Dictionary(Of String, Single)
            Dim RecordIndex As New Dictionary(Of String, Integer)
            Dim Line As String

            Using sr As New StreamReader(Me._FileStream)
                Do
                    Line = sr.ReadLine()
                    If Line Is Nothing Then Exit Do
                    ' Drops the checksum from '*' onward; it is not verified.
                    Dim star As Integer = Line.IndexOf("*"c)
                    If star > -1 Then Line = Line.Substring(0, star)
                    ' Split keeps empty fields, so field positions stay fixed even when a value is
                    ' missing.
                    Dim f() As String = Line.Trim().Split(","c)
                    Try
                        Select Case f(0)
                            ' The altitude is f(9), so at least ten fields are needed; an empty
                            ' altitude field is skipped.
                            Case "$GPGGA"
                                ' time, lat, N/S, lon, E/W, quality, satellites, HDOP, altitude, unit
                                If f.Length > 9 AndAlso f(9).Length > 0 Then Altitudes(f(1)) = Single.Parse(f(9), Inv)
                            ' Needs the date in f(9) and status A; fixes with any other status are
                            ' skipped.
                            Case "$GPRMC"
                                ' time, status, lat, N/S, lon, E/W, speed, course, date
                                If f.Length < 10 OrElse f(2) <> "A" Then Continue Do
                                ' Starts from the zeroed default, so CameraGroups stays 0, and
                                ' Altitude stays 0 until a matching $GPGGA is applied.
                                Dim Record As Record = Nothing
                                ' Southern latitudes and western longitudes become negative.
                                Record.Latitude = NMEADegrees(f(3), Inv) * If(f(4) = "S", -1, 1)
                                Record.Longitude = NMEADegrees(f(5), Inv) * If(f(6) = "W", -1, 1)
                                ' Joins the six-digit date field with the time field cut at its
                                ' fraction, giving twelve digits for ddMMyyHHmmss. For example, a
                                ' time of 123519.00 contributes 123519, and the fraction is
                                ' dropped.
                                Record.Time = DateTime.ParseExact(f(9) & f(1).Split("."c)(0), "ddMMyyHHmmss", Inv)
                                Me._TrackList.Add(Record)
                                ' Stores the record's position before sorting; the altitude pass
                                ' below depends on it.
                                RecordIndex(f(1)) = Me._TrackList.Count - 1
                        End Select
                    Catch
                        ' A malformed sentence, such as one with too few fields or an unparsable
                        ' number, skips just that line.
                        Continue Do
                    End Try
                Loop
            End Using
            ' Disposing the StreamReader also closed the underlying stream, so the field is
            ' cleared and CloseFileStream has nothing left to close.
            Me._FileStream = Nothing

            ' Records are structures, so each one is copied out, changed and written back into the
            ' list.
            For Each Time As String In Altitudes.Keys
                Dim Index As Integer
                If Not RecordIndex.TryGetValue(Time, Index) Then Continue For
                Dim Record As Record = Me._TrackList(Index)
                Record.Altitude = Altitudes(Time)
                Me._TrackList(Index) = Record
            Next

            ' Sorting must follow the altitude pass, because RecordIndex holds positions in
            ' reading order.
            Me._TrackList.Sort(Function(x, y) DateTime.Compare(x.Time, y.Time))
        End Sub

        ''' <summary>
        ''' Converts a NMEA position (d)ddmm.mmmm into decimal degrees.
        ''' </summary>
        Private Shared Function NMEADegrees(Value As String, Inv As IFormatProvider) As Double
            ' For example, 4807.038 gives 48 degrees plus 7.038 minutes divided by 60, about
            ' 48.1173.
            Dim Raw As Double = Double.Parse(Value, Inv)
            Dim Degrees As Double = Math.Floor(Raw / 100)
            Return Degrees + (Raw - Degrees * 100) / 60
        End Function

    End Class

    ''' <summary>
    ''' Reads trkpt elements from a GPX document, or rtept elements when there are none.
    ''' </summary>
    Public Class GPXImport : Inherits Import

        Sub New(FilePath As String)
            MyBase.New(FilePath)
        End Sub

        ''' <summary>
        ''' Reads the track points of the specified file.
        ''' </summary>
        Protected Overrides Sub ReadTracks()
            Dim Doc As New Xml.XmlDocument, Nodes As Xml.XmlNodeList
            ' With no resolver, external DTDs and entities are not fetched while loading.
            Doc.XmlResolver = Nothing
            Try
                ' Try to load the file.
                Doc.Load(Me._FileStream)
            Catch ex As Exception
                ' A load failure is rethrown as GPXException with the file name and the parser
                ' message, so the constructor fails.
                Try
                    Throw New GPXException(GPXException.ErrNumber.FileParseError,
                                           String.Format(GPX.ResourceString(GPX.ResourceIndex.FileParseError),
                                                         Me._FileName,
                                                         ex.Message),
                                           ex)
                Finally
                    Doc = Nothing
                End Try
            End Try

            ' Read the tracks.
            Nodes = Doc.GetElementsByTagName("trkpt")
            ' Route points are used only when there are no track points; with neither, the list
            ' stays empty.
            If Nodes.Count = 0 Then
                Nodes = Doc.GetElementsByTagName("rtept")
                If Nodes.Count = 0 Then
                    ' If no track points found.
                    Doc = Nothing
                    Exit Sub
                End If
            End If

            ' Read all track points.
            Me.ReadTrackPoint(Nodes)

            ' Sort track list.
            Me._TrackList.Sort(Function(x, y) DateTime.Compare(x.Time, y.Time))

            Doc = Nothing
            ' Close errors are ignored, and clearing the field leaves nothing for Dispose to
            ' close.
            Try
                Me._FileStream.Close()
                Me._FileStream.Dispose()
            Catch
            End Try
            Me._FileStream = Nothing
        End Sub

        ''' <summary>
        ''' Read the XML of an track point and add it to the track list.
        ''' </summary>
        Private Sub ReadTrackPoint(Nodes As Xml.XmlNodeList)
            Dim Record As Record
            ' Each node is cast to XmlElement; a failure inside a point skips only that point.
            For Each tmpNode As Xml.XmlElement In Nodes
                Record = Nothing
                Try
                    ' Val reads the leading number with '.' as the decimal separator and yields 0
                    ' for non-numeric text. A missing lat or lon attribute throws and skips the
                    ' point.
                    Record.Latitude = Val(tmpNode.Attributes("lat").Value)
                    Record.Longitude = Val(tmpNode.Attributes("lon").Value)
                    ' A child that is not an element, such as a comment, fails the cast and skips
                    ' the whole point.
                    For Each tmpTime As Xml.XmlElement In tmpNode.ChildNodes
                        Select Case tmpTime.Name
                            Case "time"
                                ' The trailing Z is removed and the text is converted to DateTime
                                ' by Visual Basic string conversion, and a failed conversion skips
                                ' the point. A point without a time keeps DateTime.MinValue and
                                ' sorts first.
                                Record.Time = tmpTime.InnerText.TrimEnd("Z"c)

                            Case "ele"
                                Record.Altitude = Val(tmpTime.InnerText)
                        End Select
                    Next
                Catch : Continue For : End Try

                ' Points that reach here are added even when their time or elevation was absent.
                Me._TrackList.Add(Record)
            Next
        End Sub

        Protected Overrides ReadOnly Property Type As ImportType
            Get
                Return ImportType.GPX
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Reads Placemark elements of a KML document, taking the position from Point coordinates and
    ''' the time parsed from child text.
    ''' </summary>
    Public Class KMLImport : Inherits Import

        Sub New(FilePath As String)
            MyBase.New(FilePath)
        End Sub

        ''' <summary>
        ''' Reads the track points of the specified file.
        ''' </summary>
        Protected Overrides Sub ReadTracks()
            Dim Doc As New Xml.XmlDocument, Nodes As Xml.XmlNodeList
            Doc.XmlResolver = Nothing
            Try
                ' Try to load the file.
                Doc.Load(Me._FileStream)
            Catch ex As Exception
                Try
                    Throw New GPXException(GPXException.ErrNumber.FileParseError,
                                           String.Format(GPX.ResourceString(GPX.ResourceIndex.FileParseError),
                                                         Me._FileName,
                                                         ex.Message),
                                           ex)
                Finally
                    Doc = Nothing
                End Try
            End Try

            ' Read the tracks.
            Nodes = Doc.GetElementsByTagName("Placemark")
            ' Only Placemark elements are read; when there are none, the list stays empty.
            If Nodes.Count = 0 Then Doc = Nothing : Exit Sub

            Me.ReadTrackPoint(Nodes)

            ' Sort track list.
            Me._TrackList.Sort(Function(x, y) DateTime.Compare(x.Time, y.Time))

            Doc = Nothing
            Try
                Me._FileStream.Close()
                Me._FileStream.Dispose()
            Catch
            End Try
            Me._FileStream = Nothing
        End Sub

        ''' <summary>
        ''' Read the XML of an track point and add it to the track list.
        ''' </summary>
        Private Sub ReadTrackPoint(Nodes As Xml.XmlNodeList)
            ' IsValid becomes True only when a time was taken from a child, and only then is the
            ' placemark kept; coordinates alone are not enough.
            Dim Record As Record, IsValid As Boolean
            For Each tmpNode As Xml.XmlElement In Nodes
                Record = Nothing : IsValid = False

                Try

                    For Each tmpTime As Xml.XmlElement In tmpNode.ChildNodes
                        ' Child names are compared in lower case, and a later child overwrites
                        ' values set by an earlier one.
                        Dim NodeName As String = tmpTime.Name.ToLower()

                        Select Case True

                            Case NodeName = "name"
                                Dim tmpValue As String = tmpTime.InnerText, tmpValueList() As String
                                If String.IsNullOrWhiteSpace(tmpValue) Then Exit Select

                                tmpValueList = tmpValue.Trim().Split(" "c)
                                If tmpValueList.Length <= 1 Then Exit Select

                                ' The name is used only when it has at least two space-separated
                                ' parts and the last part is an integer. That last part replaces
                                ' the first, the last slot is blanked, and the parts are joined
                                ' without separators. For example, 'Point 10:15 3' becomes
                                ' '310:15', which is then converted to DateTime; a failed
                                ' conversion throws and drops the placemark.
                                Dim LastInd As Integer = tmpValueList.GetUpperBound(0), tmpLastValue As String = tmpValueList(LastInd)
                                If Not Int32.TryParse(tmpLastValue.ToString, Nothing) Then Exit Select
                                tmpValueList(0) = tmpLastValue.ToString()
                                tmpValueList(LastInd) = ""
                                tmpLastValue = Nothing

                                Record.Time = String.Join("", tmpValueList)
                                IsValid = True

                            Case NodeName = "point"
                                For Each kordin As Xml.XmlElement In tmpTime.ChildNodes
                                    Select Case kordin.Name.ToLower()

                                        Case "coordinates"
                                            ' Longitude comes first, then latitude and an optional
                                            ' altitude; fewer than two values throws and drops the
                                            ' placemark.
                                            Dim tmpValues() As String = kordin.InnerText.Split(","c)
                                            Record.Longitude = Val(tmpValues.GetValue(0))
                                            Record.Latitude = Val(tmpValues.GetValue(1))

                                            If tmpValues.Length > 2 Then Record.Altitude = Val(tmpValues.GetValue(2))

                                            ' Clean up.
                                            tmpValues = Nothing

                                    End Select

                                Next

                            Case NodeName = ""
                                Dim tmpText As String = tmpTime.InnerText, tmpParts() As String
                                If String.IsNullOrWhiteSpace(tmpText) Then Exit Select

                                tmpParts = tmpText.Split(New String() {"", ""}, StringSplitOptions.RemoveEmptyEntries)
                                Dim HasDate As Boolean = False, HasTime As Boolean = False
                                Dim tmpDate As Date, tmpTimeOfDay As TimeSpan, tmpParsed As Date
                                ' Only pieces of at least five characters that parse as a DateTime
                                ' are used, and later pieces overwrite earlier ones.
                                For i As Integer = 0 To tmpParts.GetUpperBound(0)
                                    If tmpParts(i).Length >= 5 AndAlso DateTime.TryParse(tmpParts(i), tmpParsed) Then
                                        ' A piece counts as the date when it has no time of day
                                        ' and is shorter than 12 characters, or when it is longer
                                        ' than 12. It counts as the time when its time of day is
                                        ' not zero. For example, '10:15:30' (8 characters, nonzero
                                        ' time) sets only the time, and a piece of exactly 12
                                        ' characters at midnight sets neither.
                                        If (tmpParsed.TimeOfDay = TimeSpan.Zero AndAlso tmpParts(i).Length < 12) OrElse tmpParts(i).Length > 12 Then
                                            tmpDate = tmpParsed.Date
                                            HasDate = True
                                        End If
                                        If tmpParsed.TimeOfDay <> TimeSpan.Zero Then
                                            tmpTimeOfDay = tmpParsed.TimeOfDay
                                            HasTime = True
                                        End If
                                    End If
                                Next

                                ' Both parts are required; the record time is the date plus the
                                ' time of day.
                                If HasDate AndAlso HasTime Then
                                    IsValid = True
                                    Record.Time = tmpDate + tmpTimeOfDay
                                End If

                        End Select
                    Next

                Catch : Continue For : End Try

                If IsValid Then Me._TrackList.Add(Record)
            Next
        End Sub

        Protected Overrides ReadOnly Property Type As ImportType
            Get
                Return ImportType.KML
            End Get
        End Property

    End Class

End Namespace
