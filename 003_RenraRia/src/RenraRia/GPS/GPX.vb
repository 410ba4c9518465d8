Imports System.ComponentModel
Imports System.IO
Imports System.Xml
Imports RenraRia.GPS
Imports RenraRia.Types
Imports RenraRia.Math
Imports RenraRia.MessageBox
Imports RenraRia.Localization

Namespace RenraRia.GPS
''' <summary>Load and parse GPX file.</summary>
Public Class GPX
    Implements IDisposable
    Implements ILocalizationResource

#Region " Resources Management "

    ''' <summary>This property contain default name of class with local resource strings.</summary>
    Private Shared _ResourceClassName As String = ChrW(&H7C9D) + ChrW(&H779A) + ChrW(&H6DD0) + ChrW(&H56E6) + ChrW(&H662C) + ChrW(&H7C9D) + ChrW(&H6C1C) + ChrW(&H62C5) + ChrW(&H56F0) + ChrW(&H4FA2) + ChrW(&H7CBE) + ChrW(&H4043) + ChrW(&H62C5) + ChrW(&H53E0) + ChrW(&H524F) + ChrW(&H20AF) + ChrW(&H3171) + ChrW(&H3262) + ChrW(&H5123)

    ''' <summary>This enumerator contain named indexes for <see cref="_Resources"/> array.</summary>
    Public Enum ResourceIndex As Integer
        Load = 0
        FileNotFound = 1
        FileParseError = 2
        MsgBoxNoWayPointsTitle = 3
        MsgBoxNoWayPoints = 4
    End Enum

    ''' <summary>Localized resource strings.</summary>
    Private Shared _Resources As String() = Dms()

    ''' <summary>Shared LanguageResourceBase object that provide default locale in case if <see cref="ILocalizationResource.GetCurrentCultureName()"/> return an empty string.</summary>
    Private Shared WithEvents _LocalizationBase As LanguageResourceBase

    ''' <summary>Current culture.</summary>
    Private Shared _CurrentCultureName As String

    ''' <summary>Returns resource string from locale by index from <see cref="ResourceIndex"/> Enumerator.</summary>
    ''' <param name="ResIndex">Index of returning resource string.</param>
    ''' <returns>Resource string.</returns>
    Public Shared Function ResourceString(ResIndex As ResourceIndex) As String
        Return _Resources(ResIndex)
    End Function

    ''' <summary>Loads and returns to current (specified) culture.</summary>
    ''' <param name="cultureName">Culture name.</param>
    ''' <param name="InternalCultureName">Internal name of culture.</param>
    ''' <returns>Loaded resources strings in current culture.</returns>
    Shared Function GetLocalResources(cultureName As String, ByRef InternalCultureName As String) As String()
        Select Case Left(cultureName, 2)
            Case ChrW(&H4C5E) + ChrW(&H7376) 'russian language
                InternalCultureName = ChrW(&H4C5E) + ChrW(&H7376)
                Return New String(4) _
                {ChrW(&H217B) + ChrW(&H309C) + ChrW(&H40F5) + ChrW(&H4D95) _
                   , ChrW(&H207B) + ChrW(&H28A4) + ChrW(&H6153) + ChrW(&H52C8) + ChrW(&H5F17) + ChrW(&H65D0) + ChrW(&H65FF) + ChrW(&H4F12) + ChrW(&H64FE) _
                   , ChrW(&H23B7) + ChrW(&H28FE) + ChrW(&H60E4) + ChrW(&H471F) + ChrW(&H71D4) + ChrW(&H7005) + ChrW(&H4D77) + ChrW(&H434E) + ChrW(&H71A4) + ChrW(&H7005) + ChrW(&H65EB) + ChrW(&H66E4) + ChrW(&H6312) + ChrW(&H73FA) + ChrW(&H7523) + ChrW(&H4510) + ChrW(&H453F) + ChrW(&H4422) + ChrW(&H7113) + ChrW(&H57D5) + ChrW(&H4663) + ChrW(&H4B26) + ChrW(&H5E3A) + ChrW(&H4838) _
                   , ChrW(&H2EBB) + ChrW(&H61DE) + ChrW(&H4DCE) + ChrW(&H5D39) + ChrW(&H4374) + ChrW(&H4BE8) + ChrW(&H6B07) + ChrW(&H4DA3) + ChrW(&H3D22) + ChrW(&H53C8) + ChrW(&H5600) + ChrW(&H4E05) + ChrW(&H5980) _
                   , ChrW(&H2D38) + ChrW(&H5F70) + ChrW(&H4B49) + ChrW(&H7181) + ChrW(&H4F92) + ChrW(&H6A80) + ChrW(&H6070) + ChrW(&H560E) + ChrW(&H7F7D) + ChrW(&H4067) + ChrW(&H548F) + ChrW(&H4A61) + ChrW(&H526C) + ChrW(&H774D) + ChrW(&H6EA3) + ChrW(&H4288) + ChrW(&H6D1F) + ChrW(&H5849) + ChrW(&H23B7) + ChrW(&H3486) + ChrW(&H51CF) + ChrW(&H4A6A) + ChrW(&H54E8) + ChrW(&H5859) + ChrW(&H4D46) + ChrW(&H4EEA) + ChrW(&H7FA6) + ChrW(&H5584) + ChrW(&H7BB3) + ChrW(&H6DCA) + ChrW(&H4E66) + ChrW(&H750B) + ChrW(&H51CF) + ChrW(&H4576) + ChrW(&H501C) + ChrW(&H68E8) + ChrW(&H7662) + ChrW(&H5BEA) + ChrW(&H4DD2) + ChrW(&H580C) + ChrW(&H40F5) + ChrW(&H4D95)}
            Case Else
                InternalCultureName = ChrW(&H6F85) + ChrW(&H6E84) + ChrW(&H6F85) + ChrW(&H3C8A) + ChrW(&H5EC5)
                Return New String(4) _
                {ChrW(&H7294) + ChrW(&H526C) + ChrW(&H7007) + ChrW(&H3160) + ChrW(&H7604) + ChrW(&H5C3B) _
                    , ChrW(&H68EB) + ChrW(&H796A) + ChrW(&H7304) + ChrW(&H58EB) + ChrW(&H460C) + ChrW(&H5D3E) + ChrW(&H53BD) + ChrW(&H6E4D) + ChrW(&H4AE5) + ChrW(&H5C3B) + ChrW(&H744D) + ChrW(&H7CB0) + ChrW(&H6943) + ChrW(&H69EA) + ChrW(&H61F7) _
                    , ChrW(&H68EB) + ChrW(&H796A) + ChrW(&H5D4C) + ChrW(&H440C) + ChrW(&H617C) + ChrW(&H6C54) + ChrW(&H5BEC) + ChrW(&H49E6) + ChrW(&H4293) + ChrW(&H44F0) + ChrW(&H6C5C) + ChrW(&H6406) + ChrW(&H49C9) + ChrW(&H7604) + ChrW(&H74F8) + ChrW(&H6973) + ChrW(&H5FED) + ChrW(&H6487) + ChrW(&H6950) + ChrW(&H7C7D) + ChrW(&H4BBC) + ChrW(&H6031) + ChrW(&H49D8) + ChrW(&H5275) + ChrW(&H6D13) + ChrW(&H407C) + ChrW(&H7439) + ChrW(&H648B) + ChrW(&H7516) + ChrW(&H3535) + ChrW(&H51FD) + ChrW(&H5A24) + ChrW(&H7D6F) + ChrW(&H4756) + ChrW(&H580C) + ChrW(&H5571) _
                    , ChrW(&H68EB) + ChrW(&H796A) + ChrW(&H5D4C) + ChrW(&H440C) + ChrW(&H4732) + ChrW(&H6872) + ChrW(&H4C69) + ChrW(&H44F0) + ChrW(&H617A) + ChrW(&H6816) + ChrW(&H5B04) + ChrW(&H60B0) + ChrW(&H6620) + ChrW(&H45E1) + ChrW(&H510D) + ChrW(&H7664) + ChrW(&H6891) + ChrW(&H6473) + ChrW(&H67F5) + ChrW(&H40CB) + ChrW(&H7AF7) + ChrW(&H60CB) + ChrW(&H51D7) + ChrW(&H5E39) + ChrW(&H3535) + ChrW(&H65E3) + ChrW(&H53BD) + ChrW(&H5ADA) + ChrW(&H6F7B) + ChrW(&H4883) + ChrW(&H5E43) + ChrW(&H58D2) + ChrW(&H6E62) + ChrW(&H4CBC) + ChrW(&H4435) + ChrW(&H58AA) + ChrW(&H4DE4) + ChrW(&H6AE6) + ChrW(&H4D6D) + ChrW(&H566F) + ChrW(&H574B) + ChrW(&H7160) + ChrW(&H407A) + ChrW(&H4286) _
                    , ChrW(&H68EB) + ChrW(&H796A) + ChrW(&H6CEF) + ChrW(&H5C0A) + ChrW(&H75D1) + ChrW(&H5891) + ChrW(&H6C84) + ChrW(&H5A09) + ChrW(&H3D62) + ChrW(&H4891) + ChrW(&H7D4B) + ChrW(&H4B99) + ChrW(&H540E) + ChrW(&H48C3) + ChrW(&H6CF8) + ChrW(&H4CCB) + ChrW(&H360A) + ChrW(&H6883) + ChrW(&H6C1D) + ChrW(&H76FB)}
        End Select
    End Function

    ''' <summary> Returns to current (specified) culture of resources strings collection. </summary>
    ''' <returns> Own resources strings collection for current (specified) culture. </returns>
    Shared Function ResourceNames() As String()
        Return System.Enum.GetNames(GetType(ResourceIndex))
    End Function

    ''' <summary>Loads resource strings for the current culture.</summary>
    ''' <returns>Appropriate resource string(s) from <see cref="_Resources"/> collection.</returns>
    Private Shared Function Dms() As String()
        _LocalizationBase = LocalizationBase.LanguageResource

        ' Returning resource strings from default shared resource(BaseLanguage) if no current (specified) culture.
        Dim cultureName As String = My.Application.Culture.Name
        If _LocalizationBase IsNot Nothing Then
            Dim rez As INI.Section = _LocalizationBase.LoadResourceDataSection(cultureName, _ResourceClassName)
            If rez IsNot Nothing Then
                ' If load resources strings from default section for current (specified) culture - return it.
                _CurrentCultureName = cultureName 'Set current culture to specified.
                Return LanguageResourceBase.LoadLocalizationFromSection(rez, [Enum].GetNames(GetType(ResourceIndex)),
                                                                        GetLocalResources(cultureName, Nothing))
            End If
        End If

        ' Returning resource strings from own collection of resource strings if no current (specified) culture.
        Return GetLocalResources(cultureName, _CurrentCultureName)
    End Function

    ''' <summary>This function return class name with local resource strings.</summary>
    ''' <returns>Class name with local resource strings.</returns>
    Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    ''' <summary>Returns array of string with names of culture with local resources strings.</summary>
    ''' <returns>Array of string with names of culture with local resources strings.</returns>
    Public Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
        Return New String(1) {ChrW(&H4C5E) + ChrW(&H7376), ""}
    End Function

    ''' <summary>This function returns current set culture name for resources strings.</summary>
    ''' <returns>The culture name.</returns>
    Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
        ' Return empty string if no current (specified) culture - to set default culture.
        If _CurrentCultureName IsNot Nothing Then Return _CurrentCultureName
        Return If(My.Application.Culture.Name.StartsWith(ChrW(&H4C5E) + ChrW(&H7376)),
            ChrW(&H4C5E) + ChrW(&H7376), "")
    End Function

    ''' <summary>This function return names and values of local resource strings.</summary>
    ''' <param name="cultureName">Name of culture of which you need get resource strings. Set this parameter to empty string to return resource string for current culture.</param>
    ''' <param name="names">Return names array.</param>
    ''' <param name="values">Return local resources strings array.</param>
    ''' <returns>True if successful, false otherwise.</returns>
    Private Function GetCultureData(cultureName As String, ByRef names() As String, ByRef values() As String) As Boolean Implements ILocalizationResource.GetCultureData
        names = [Enum].GetNames(GetType(ResourceIndex))
        If _Resources Is Nothing Then
            Dim InternalCultureName As String = Nothing
            values = GetLocalResources(GetCurrentCultureName, InternalCultureName)
        Else
            values = CType(_Resources.Clone(), String())
        End If
        Return True
    End Function

    ''' <summary>This function set local resource strings. 
    ''' Strings that exist in current culture but in <paramref name="cultureName"/> not exist - will be remains in current values.
    ''' Strings that not exist in current culture but exist in <paramref name="cultureName"/> - will be ignored.</summary>
    ''' <param name="cultureName">Name of culture to which you need set values of resource strings.</param>
    ''' <param name="names">Resource names to set.</param>
    ''' <param name="values">Resource values to set.</param>
    ''' <returns>True if successful, false otherwise.</returns>
    Private Function SetCultureData(cultureName As String, names() As String, values() As String) As Boolean Implements ILocalizationResource.SetCultureData
        Dim curNames() As String = [Enum].GetNames(GetType(ResourceIndex))
        Dim _tmpRes() As String = GetLocalResources(cultureName, Nothing)
        For i As Integer = 0 To names.GetUpperBound(0)
            Dim _tmpResIndex As ResourceIndex = Nothing
            If [Enum].TryParse(names(i), _tmpResIndex) Then _tmpRes(_tmpResIndex) = values(i)
        Next
        _CurrentCultureName = cultureName
        _Resources = _tmpRes
        Return True
    End Function

    ''' <summary>This procedure set current culture name.</summary>
    ''' <param name="cultureName">Name of culture to set as current. Empty string - is default value.</param>
    Private Sub SetCurrentCultureName(cultureName As String) Implements ILocalizationResource.SetCurrentCultureName

        ' Set current culture to specified.
        If _LocalizationBase IsNot Nothing Then
            Dim rez As INI.Section = _LocalizationBase.LoadResourceDataSection(cultureName, GetResourceClassName())
            If rez IsNot Nothing Then
                _Resources = LanguageResourceBase.LoadLocalizationFromSection(rez, [Enum].GetNames(GetType(ResourceIndex)),
                                                                            GetLocalResources("", Nothing))
                If _Resources Is Nothing Then
                    _Resources = GetLocalResources(cultureName, _CurrentCultureName)
                    Exit Sub
                Else
                    _CurrentCultureName = cultureName
                    Exit Sub
                End If
            End If
        End If
        _Resources = GetLocalResources(cultureName, _CurrentCultureName)
    End Sub

#End Region

#Region " Constructors - Destructor - Variables "

    ''' <summary> Name of file. </summary>
    Protected _FileName As String = Nothing
    ''' <summary> Collection of waypoints. </summary>
    Protected _WayPoints As New List(Of WayPoint)
    ''' <summary> Used in SyncLock statement to serialize access to shared data. </summary>
    Private _SearchSyncLock As New Object
    ''' <summary> The search radius. </summary>
    Private _SearchRadius As Double
    ''' <summary> The searching coordinate. </summary>
    Private _SearchCoord As GPSCoordinate
    ''' <summary> The searching waypoint name. </summary>
    Private _SearchPOI As String = Nothing

    ''' <summary> Default class constructor. </summary>
    Public Sub New()
        ' Load resources strings from current (specified) culture.
        Dms()
    End Sub

    ''' <summary> Class constructor. </summary>
    ''' <param name="gpxFile"> GPX file name. </param>
    Public Sub New(ByVal gpxFile As String)
        ' Load resources strings from current (specified) culture.
        Dms()
        ' Load gpx file.
        Load(gpxFile)
    End Sub

#Region " IDisposable Support "

    Private disposedValue As Boolean ' To detect redundant calls

    ''' <summary>
    ''' Implements the disposable pattern.
    ''' </summary>
    ''' <param name="disposing"> False if called by runtime from within the finalizer and should not reference other objects. </param>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Dispose managed state (managed objects).
                _WayPoints.Clear()
            End If
        End If
        Me.disposedValue = True
    End Sub

    ''' <summary> Implements the disposable pattern. </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Put cleanup code in {Dispose(ByVal disposing As Boolean)} above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#End Region

#Region " Properties "

    ''' <summary> Set and get file name. </summary>
    Public Property File() As String
        Get
            Return _FileName
        End Get
        Set(value As String)
            _FileName = value
        End Set
    End Property

    ''' <summary> Get collection of waypoints. </summary>
    Public ReadOnly Property WayPoints() As List(Of WayPoint)
        Get
            Return _WayPoints
        End Get
    End Property

#End Region

#Region " Procedures And Functions "

    ''' <summary> Load and parse GPX file. </summary>
    ''' <param name="gpxFile"> GPX file name. </param>
    ''' <param name="DontLoadNonExist"> [optional] Do not attempt to open the file if it does not exist. </param>
    ''' <returns> True if file is success parsed / False if file not parsed. </returns>
    ''' <exception cref="GPXException"> Thrown when a GPX error condition occurs. </exception>
    Public Function Load(gpxFile As String, Optional ByVal DontLoadNonExist As Boolean = False) As Boolean
        If String.IsNullOrEmpty(gpxFile) Then
            If DontLoadNonExist Then Return False
            Throw New GPXException(GPXException.ErrNumber.FileNameIsEmpty _
                                   , _Resources(ResourceIndex.Load) + ChrW(&H4020) + GPXException.TranslateErrNumber(GPXException.ErrNumber.FileNameIsEmpty))
        ElseIf System.IO.File.Exists(gpxFile) Then
            _FileName = gpxFile
            Call LoadFile(gpxFile)
        Else
            If DontLoadNonExist Then Return False
            Throw New GPXException(GPXException.ErrNumber.FileNotFound _
                                , String.Format(_Resources(ResourceIndex.FileNotFound), gpxFile))
        End If
        Return True
    End Function

#Region " Searching "

    ''' <summary> Search the point of interest. </summary>
    ''' <param name="poi"> The point of interest. </param>
    ''' <returns> The Gps-Coordinate if found, null if not. </returns>
    Default Public ReadOnly Property Position(ByVal poi As String) As GPSCoordinate
        Get
            If String.IsNullOrEmpty(poi) Then Return Nothing
            Dim index As Integer
            SyncLock _SearchSyncLock
                _SearchPOI = poi
                index = _WayPoints.FindIndex(AddressOf IsPointOfInterest)
                Return If(index = -1, Nothing, _WayPoints(index).GPS)
            End SyncLock
        End Get
    End Property

    ''' <summary> Find the waypoint name for the specified point of interest. </summary>
    ''' <param name="coord"> The searching coordinate. </param>
    ''' <param name="radius"> [optional] The distance for searching. </param>
    ''' <returns> The waypoint name if found, null if not. </returns>
    Public Function FindPOI(coord As GPSCoordinate, Optional radius As Double = 0.01) As String
        Dim position As Integer
        SyncLock _SearchSyncLock
            If (coord Is Nothing) Then Return Nothing
            _SearchCoord = coord
            _SearchRadius = System.Math.Abs(radius)
            position = _WayPoints.FindIndex(AddressOf IsNearPointOfInterest)
            Return If(position = -1, Nothing, _WayPoints(position).Name)
        End SyncLock
    End Function

    ''' <summary> Find nearest point of interest by distance to the coord. </summary>
    ''' <param name="itm"> The itm. </param>
    ''' <returns> true if it is point of interest, false if it not. </returns>
    Private Function IsNearPointOfInterest(ByVal itm As WayPoint) As Boolean
        If itm Is Nothing Then Return False
        Return System.Math.Abs(GPSCoordinate.Distance(_SearchCoord, itm.GPS)) <= _SearchRadius
    End Function

    ''' <summary> Find exact point of interest. </summary>
    ''' <param name="itm"> The itm. </param>
    ''' <returns> true if it is point of interest, false if it not. </returns>
    Private Function IsPointOfInterest(ByVal itm As WayPoint) As Boolean
        Return _SearchPOI.Equals(itm.Name, StringComparison.OrdinalIgnoreCase)
    End Function

#End Region

#Region "  Add Waypoint To Collection _WayPoints "

    ''' <summary> Add waypoint to collection. </summary>
    ''' <param name="file"> The GPS file name. </param>
    ''' <exception cref="GPXException"> Thrown when a GPX error condition occurs. </exception>
    Private Sub LoadFile(ByVal file As String)
        Dim gpx As New XmlDocument
        gpx.XmlResolver = Nothing
        Me._FileName = file
        Try
            gpx.Load(file)
        Catch ex As Exception
            Try
                Throw New GPXException(GPXException.ErrNumber.FileParseError _
                                        , String.Format(_Resources(ResourceIndex.FileParseError), file, ex.Message) _
                                        , ex)
            Finally
                gpx = Nothing
            End Try
        End Try
        Dim lst As XmlNodeList = gpx.GetElementsByTagName(ChrW(&H76D0) + ChrW(&H713A) + ChrW(&H41A2) + ChrW(&H7B68))

        If lst.Count = 0 Then
            MessageBox.Message.Show(_Resources(ResourceIndex.MsgBoxNoWayPoints) _
                        , _Resources(ResourceIndex.MsgBoxNoWayPointsTitle),
                        MessageBox.eIcon.Information, MessageBox.eButton.Ok, MessageBox.eButton.None, "")
            Exit Sub
        End If

        For Each item As XmlElement In lst
            ' Create new waypoint.
            Dim wpt As New WayPoint()
            Dim wptlon As Longitude = Nothing, wptlat As Latitude = Nothing
            Dim wptele As Double = 0
            Try
                wptlat = New Latitude(Val(item.Attributes(ChrW(&H656C) + ChrW(&H4B75) + ChrW(&H71E5) + ChrW(&H69E2) + ChrW(&H764C) + ChrW(&H7960)).Value))
                wptlon = New Longitude(Val(item.Attributes(ChrW(&H6545) + ChrW(&H58B6) + ChrW(&H4CD3) + ChrW(&H7588) + ChrW(&H7558) + ChrW(&H764E)).Value))
                For Each subnode As XmlElement In item.ChildNodes
                    Select Case subnode.Name
                        Case ChrW(&H6E6A) + ChrW(&H4EE2) + ChrW(&H7E86) + ChrW(&H7E86) + ChrW(&H52F1) + ChrW(&H4BE0) + ChrW(&H7A06) + ChrW(&H6570) + ChrW(&H6236) + ChrW(&H6B42) + ChrW(&H286A) + ChrW(&H2932) + ChrW(&H65A5) + ChrW(&H2D60) + ChrW(&H3530) + ChrW(&H77E5) + ChrW(&H7AA8) + ChrW(&H50B9)
                            wpt.Name = subnode.InnerText
                        Case ChrW(&H575C) + ChrW(&H4C81) + ChrW(&H7756) + ChrW(&H7756) + ChrW(&H628B) + ChrW(&H4DC6) + ChrW(&H7A06) + ChrW(&H6570) + ChrW(&H6236) + ChrW(&H6B42)
                            wptele = Val(subnode.InnerText)
                        Case Else
                    End Select
                Next
                wpt.GPS = New GPSCoordinate(wptlat, wptlon, wptele)
            Catch
                Continue For
            End Try
            _WayPoints.Add(wpt)
        Next
        ' Dispose object.
        gpx = Nothing
    End Sub

#End Region

#End Region

End Class

''' <summary> XML Parse Exception. </summary>
Public Class GPXException
    Inherits Exception
    Implements ILocalizationResource

#Region " Resources Management "

    ''' <summary>This property contain default name of class with local resource strings.</summary>
    Private Shared _ResourceClassName As String = ChrW(&H76D0) + ChrW(&H713A) + ChrW(&H41A2) + ChrW(&H7B68) + ChrW(&H567D) + ChrW(&H7F7C) + ChrW(&H2AA1) + ChrW(&H4851) + ChrW(&H6321) + ChrW(&H2EC9) + ChrW(&H2AE3) + ChrW(&H30C6) + ChrW(&H7170) + ChrW(&H2246) + ChrW(&H2157) + ChrW(&H540A)

    ''' <summary>This enumerator contain named indexes for <see cref="_Resources"/> array.</summary>
    Public Enum ResourceIndex As Integer
        NoError = 0
        UnknownError = 1
        FileNotFound = 2
        FileNameIsEmpty = 3
        FileParseError = 4
        UnknownErrNumber = 5
    End Enum

    ''' <summary>Localized resource strings.</summary>
    Private Shared _Resources As String() = Dms()

    ''' <summary>Shared LanguageResourceBase object that provide default locale in case if <see cref="ILocalizationResource.GetCurrentCultureName()"/> return an empty string.</summary>
    Private Shared WithEvents _LocalizationBase As LanguageResourceBase

    ''' <summary>Current culture.</summary>
    Private Shared _CurrentCultureName As String

    ''' <summary>Loads and returns to current (specified) culture.</summary>
    ''' <param name="cultureName">Culture name.</param>
    ''' <param name="InternalCultureName">Internal name of culture.</param>
    ''' <returns>Loaded resources strings in current culture.</returns>
    Shared Function GetLocalResources(cultureName As String, ByRef InternalCultureName As String) As String()
        Select Case Left(cultureName, 2)
            Case ChrW(&H4C5E) + ChrW(&H7376) 'russian language
                InternalCultureName = ChrW(&H4C5E) + ChrW(&H7376)
                Return New String(5) _
                {ChrW(&H7F7C) + ChrW(&H62A9) + ChrW(&H4048) + ChrW(&H2686) + ChrW(&H2466) + ChrW(&H35B8) _
                    , ChrW(&H7F7C) + ChrW(&H5ECC) + ChrW(&H6B37) + ChrW(&H5C4C) + ChrW(&H434E) + ChrW(&H5C77) + ChrW(&H7D38) + ChrW(&H4179) + ChrW(&H75B1) + ChrW(&H4C07) + ChrW(&H4B95) + ChrW(&H5F78) + ChrW(&H32FD) + ChrW(&H6EBF) + ChrW(&H5A3C) + ChrW(&H4A54) + ChrW(&H5991) + ChrW(&H64E6) + ChrW(&H653D) _
                    , ChrW(&H3DFA) + ChrW(&H69E7) + ChrW(&H4509) + ChrW(&H7E30) + ChrW(&H6E50) + ChrW(&H749C) + ChrW(&H7BDA) + ChrW(&H402D) + ChrW(&H60EC) + ChrW(&H5C20) + ChrW(&H7019) + ChrW(&H6625) + ChrW(&H4FB9) + ChrW(&H68AE) + ChrW(&H4A27) + ChrW(&H746B) + ChrW(&H7AB8) + ChrW(&H4E0B) + ChrW(&H6883) + ChrW(&H3A13) + ChrW(&H7EC0) + ChrW(&H3D0F) + ChrW(&H7730) + ChrW(&H486B) + ChrW(&H7A9E) + ChrW(&H70A8) + ChrW(&H6DBF) + ChrW(&H7849) + ChrW(&H7D9D) + ChrW(&H3902) + ChrW(&H609A) + ChrW(&H6BC8) + ChrW(&H5242) + ChrW(&H7829) + ChrW(&H5B74) + ChrW(&H4CCE) + ChrW(&H68A4) _
                    , ChrW(&H4DC4) + ChrW(&H785C) + ChrW(&H50BA) + ChrW(&H4988) + ChrW(&H3981) + ChrW(&H75A9) + ChrW(&H50A6) + ChrW(&H4D49) + ChrW(&H7D18) + ChrW(&H55D0) + ChrW(&H43CD) + ChrW(&H752D) + ChrW(&H53CC) + ChrW(&H6F67) + ChrW(&H4F18) + ChrW(&H180B) + ChrW(&H2D57) + ChrW(&H222B) + ChrW(&H501C) + ChrW(&H45D5) + ChrW(&H63F3) + ChrW(&H57F6) + ChrW(&H57FF) + ChrW(&H5CD4) + ChrW(&H42A0) + ChrW(&H5354) + ChrW(&H3E4D) + ChrW(&H414A) + ChrW(&H645C) + ChrW(&H7B7C) + ChrW(&H75E7) + ChrW(&H565C) + ChrW(&H4B6C) + ChrW(&H207B) + ChrW(&H62D3) + ChrW(&H4EE2) + ChrW(&H7E86) + ChrW(&H7E86) + ChrW(&H52F1) + ChrW(&H4BE0) + ChrW(&H7A06) + ChrW(&H6570) + ChrW(&H6236) + ChrW(&H6B42) + ChrW(&H286A) + ChrW(&H2932) + ChrW(&H65A5) + ChrW(&H2D60) + ChrW(&H3530) + ChrW(&H77E5) + ChrW(&H7AA8) + ChrW(&H50B9) _
                    , "" _
                    , ""}
            Case Else
                InternalCultureName = ChrW(&H6F85) + ChrW(&H6E84) + ChrW(&H6F85) + ChrW(&H3C8A) + ChrW(&H5EC5)
                Return New String(5) _
                {ChrW(&H66B2) + ChrW(&H6A85) + ChrW(&H4E22) + ChrW(&H7023) + ChrW(&H6A85) + ChrW(&H3F0A) + ChrW(&H6E4F) + ChrW(&H6E4F) + ChrW(&H40D0) + ChrW(&H54F8) + ChrW(&H3774) + ChrW(&H594D) + ChrW(&H4D8C) + ChrW(&H7DF3) _
                    , ChrW(&H7575) + ChrW(&H7570) + ChrW(&H5463) + ChrW(&H6207) + ChrW(&H5B16) + ChrW(&H6BC5) + ChrW(&H71EB) + ChrW(&H488A) + ChrW(&H6D13) + ChrW(&H538E) + ChrW(&H30B6) + ChrW(&H3A31) + ChrW(&H5D8C) + ChrW(&H7DA5) _
                    , ChrW(&H7A88) + ChrW(&H674A) + ChrW(&H6E61) + ChrW(&H779A) + ChrW(&H419B) + ChrW(&H6C39) + ChrW(&H5BFA) + ChrW(&H5E0F) + ChrW(&H4703) + ChrW(&H3903) + ChrW(&H4DC6) + ChrW(&H4EAA) + ChrW(&H50DF) + ChrW(&H709D) + ChrW(&H753D) + ChrW(&H6C76) + ChrW(&H43E9) + ChrW(&H7022) + ChrW(&H64E6) + ChrW(&H42EE) + ChrW(&H564C) + ChrW(&H7191) + ChrW(&H5B99) + ChrW(&H2557) + ChrW(&H4BE6) + ChrW(&H64BC) + ChrW(&H6EBF) + ChrW(&H7EC2) + ChrW(&H5371) + ChrW(&H7126) + ChrW(&H69B6) + ChrW(&H41DF) + ChrW(&H6484) + ChrW(&H5EE0) + ChrW(&H591D) + ChrW(&H6BB9) + ChrW(&H480E) + ChrW(&H7FAA) + ChrW(&H7E4C) + ChrW(&H5CC4) _
                    , ChrW(&H103D) + ChrW(&H533C) + ChrW(&H3E6E) + ChrW(&H6203) + ChrW(&H280C) + ChrW(&H674A) + ChrW(&H6E61) + ChrW(&H779A) + ChrW(&H419B) + ChrW(&H6C39) + ChrW(&H5BFA) + ChrW(&H5E0F) + ChrW(&H4703) + ChrW(&H3903) + ChrW(&H7575) + ChrW(&H7570) + ChrW(&H5463) + ChrW(&H6207) + ChrW(&H5B16) + ChrW(&H6BC5) + ChrW(&H71EB) + ChrW(&H488A) + ChrW(&H53D0) + ChrW(&H7448) + ChrW(&H6DE6) + ChrW(&H6105) + ChrW(&H732D) + ChrW(&H50F7) + ChrW(&H6E7D) + ChrW(&H486B) + ChrW(&H4DB7) + ChrW(&H4B79) + ChrW(&H75DC) + ChrW(&H430A) + ChrW(&H6994) + ChrW(&H5E91) + ChrW(&H53DF) + ChrW(&H6ABD) + ChrW(&H5B4D) + ChrW(&H713A) + ChrW(&H4142) + ChrW(&H67B0) + ChrW(&H6EC4) + ChrW(&H603D) + ChrW(&H448F) + ChrW(&H63DE) + ChrW(&H5CD4) + ChrW(&H480E) + ChrW(&H48A0) + ChrW(&H20E0) + ChrW(&H6D63) _
                    , ChrW(&H4D73) + ChrW(&H2A3F) + ChrW(&H260C) + ChrW(&H46D5) + ChrW(&H40CA) + ChrW(&H2A72) + ChrW(&H2C55) + ChrW(&H7F7C) + ChrW(&H2D77) + ChrW(&H445E) + ChrW(&H4D2E) + ChrW(&H4E30) + ChrW(&H449B) + ChrW(&H2145) + ChrW(&H42AA) + ChrW(&H3623) + ChrW(&H4812) + ChrW(&H54A3) + ChrW(&H3D98) + ChrW(&H3A13) + ChrW(&H75BA) + ChrW(&H3E20) + ChrW(&H2BC1) + ChrW(&H4C8B) + ChrW(&H3307) + ChrW(&H60AE) + ChrW(&H2202) + ChrW(&H4A82) + ChrW(&H4D50) + ChrW(&H748F) + ChrW(&H6E79) + ChrW(&H6B8B) + ChrW(&H5B96) + ChrW(&H5041) + ChrW(&H4F20) + ChrW(&H48E4) + ChrW(&H03BC) + ChrW(&H178B) + ChrW(&H5000) + ChrW(&H6D8B) + ChrW(&H6EE2) + ChrW(&H4796) + ChrW(&H6B61) + ChrW(&H62E6) + ChrW(&H53BF) _
                    , ChrW(&H2AA1) + ChrW(&H4851) + ChrW(&H6321) + ChrW(&H2EC9) + ChrW(&H2AE3) + ChrW(&H30C6) + ChrW(&H7170) + ChrW(&H2246) + ChrW(&H2157) + ChrW(&H5B1B)}
        End Select
    End Function

    ''' <summary> Returns to current (specified) culture of resources strings collection. </summary>
    ''' <returns> Own resources strings collection for current (specified) culture. </returns>
    Shared Function ResourceNames() As String()
        Return System.Enum.GetNames(GetType(ResourceIndex))
    End Function

    ''' <summary>This function return class name with local resource strings.</summary>
    ''' <returns>Class name with local resource strings.</returns>
    Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
        Return _ResourceClassName
    End Function

    ''' <summary>Loads resource strings for the current culture.</summary>
    ''' <returns>Appropriate resource string(s) from <see cref="_Resources"/> collection.</returns>
    Private Shared Function Dms() As String()
        _LocalizationBase = LocalizationBase.LanguageResource

        ' Returning resource strings from default shared resource(BaseLanguage) if no current (specified) culture.
        Dim cultureName As String = My.Application.Culture.Name
        If _LocalizationBase IsNot Nothing Then
            Dim rez As INI.Section = _LocalizationBase.LoadResourceDataSection(cultureName, _ResourceClassName)
            If rez IsNot Nothing Then
                ' If load resources strings from default section for current (specified) culture - return it.
                _CurrentCultureName = cultureName 'Set current culture to specified.
                Return LanguageResourceBase.LoadLocalizationFromSection(rez, [Enum].GetNames(GetType(ResourceIndex)),
                                                                        GetLocalResources(cultureName, Nothing))
            End If
        End If

        ' Returning resource strings from own collection of resource strings if no current (specified) culture.
        Return GetLocalResources(cultureName, _CurrentCultureName)
    End Function

    ''' <summary>Returns array of string with names of culture with local resources strings.</summary>
    ''' <returns>Array of string with names of culture with local resources strings.</returns>
    Public Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
        Return New String(1) {ChrW(&H4C5E) + ChrW(&H7376), ""}
    End Function

    ''' <summary>This function returns current set culture name for resources strings.</summary>
    ''' <returns>The culture name.</returns>
    Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
        ' Return empty string if no current (specified) culture - to set default culture.
        If _CurrentCultureName IsNot Nothing Then Return _CurrentCultureName
        Return If(My.Application.Culture.Name.StartsWith(ChrW(&H4C5E) + ChrW(&H7376)),
            ChrW(&H4C5E) + ChrW(&H7376), "")
    End Function

    ''' <summary>This function return names and values of local resource strings.</summary>
    ''' <param name="cultureName">Name of culture of which you need get resource strings. Set this parameter to empty string to return resource string for current culture.</param>
    ''' <param name="names">Return names array.</param>
    ''' <param name="values">Return local resources strings array.</param>
    ''' <returns>True if successful, false otherwise.</returns>
    Private Function GetCultureData(cultureName As String, ByRef names() As String, ByRef values() As String) As Boolean Implements ILocalizationResource.GetCultureData
        names = [Enum].GetNames(GetType(ResourceIndex))
        If _Resources Is Nothing Then
            Dim InternalCultureName As String = Nothing
            values = GetLocalResources(GetCurrentCultureName, InternalCultureName)
        Else
            values = CType(_Resources.Clone(), String())
        End If
        Return True
    End Function

    ''' <summary>This function set local resource strings. 
    ''' Strings that exist in current culture but in <paramref name="cultureName"/> not exist - will be remains in current values.
    ''' Strings that not exist in current culture but exist in <paramref name="cultureName"/> - will be ignored.</summary>
    ''' <param name="cultureName">Name of culture to which you need set values of resource strings.</param>
    ''' <param name="names">Resource names to set.</param>
    ''' <param name="values">Resource values to set.</param>
    ''' <returns>True if successful, false otherwise.</returns>
    Private Function SetCultureData(cultureName As String, names() As String, values() As String) As Boolean Implements ILocalizationResource.SetCultureData
        Dim curNames() As String = [Enum].GetNames(GetType(ResourceIndex))
        Dim _tmpRes() As String = GetLocalResources(cultureName, Nothing)
        For i As Integer = 0 To names.GetUpperBound(0)
            Dim _tmpResIndex As ResourceIndex = Nothing
            If [Enum].TryParse(names(i), _tmpResIndex) Then _tmpRes(_tmpResIndex) = values(i)
        Next
        _CurrentCultureName = cultureName
        _Resources = _tmpRes
        Return True
    End Function

    ''' <summary>This procedure set current culture name.</summary>
    ''' <param name="cultureName">Name of culture to set as current. Empty string - is default value.</param>
    Private Sub SetCurrentCultureName(cultureName As String) Implements ILocalizationResource.SetCurrentCultureName

        ' Set current culture to specified.
        If _LocalizationBase IsNot Nothing Then
            Dim rez As INI.Section = _LocalizationBase.LoadResourceDataSection(cultureName, GetResourceClassName())
            If rez IsNot Nothing Then
                _Resources = LanguageResourceBase.LoadLocalizationFromSection(rez, [Enum].GetNames(GetType(ResourceIndex)),
                                                                            GetLocalResources("", Nothing))
                If _Resources Is Nothing Then
                    _Resources = GetLocalResources(cultureName, _CurrentCultureName)
                    Exit Sub
                Else
                    _CurrentCultureName = cultureName
                    Exit Sub
                End If
            End If
        End If
        _Resources = GetLocalResources(cultureName, _CurrentCultureName)
    End Sub

#End Region

    ''' <summary> Error numbers. </summary>
    Public Enum ErrNumber As Integer
        NoError = ResourceIndex.NoError
        UnknownError = ResourceIndex.UnknownError
        FileNameIsEmpty = 2
        FileNotFound = 3
        FileParseError = ResourceIndex.FileParseError
    End Enum

    Protected _ErrNumber As ErrNumber = ErrNumber.NoError

    ''' <summary> Initializes a new instance of the <see cref="GPXException" /> class with a specified error message and a reference to the inner exception that is the cause of this exception. </summary>
    ''' <param name="ex"> The error description code. </param>
    Public Sub New(ex As ErrNumber)
        MyBase.New(TranslateErrNumber(ex))
        _ErrNumber = ex
    End Sub

    ''' <summary> Initializes a new instance of the <see cref="GPXException" /> class with a specified error message and a reference to the inner exception that is the cause of this exception. </summary>
    ''' <param name="msg"> The message that describes the error. </param>
    Public Sub New(msg As String)
        MyBase.New(msg)
        _ErrNumber = ErrNumber.UnknownError
    End Sub

    ''' <summary> Initializes a new instance of the <see cref="GPXException" /> class with a specified error message and a reference to the inner exception that is the cause of this exception. </summary>
    ''' <param name="ex"> The error description code. </param>
    ''' <param name="msg"> The message that describes the error. </param>
    Public Sub New(ex As ErrNumber, msg As String)
        MyBase.New(msg)
        _ErrNumber = ex
    End Sub

    ''' <summary> Initializes a new instance of the <see cref="GPXException" /> class with a specified error message and a reference to the inner exception that is the cause of this exception. </summary>
    ''' <param name="ex"> The error description code. </param>
    ''' <param name="innerException"> The exception that is the cause of the current exception, or a null reference (Nothing in Visual Basic) if no inner exception is specified. </param>
    Public Sub New(ex As ErrNumber, innerException As Exception)
        MyBase.New(TranslateErrNumber(ex), innerException)
        _ErrNumber = ex
    End Sub

    ''' <summary> Initializes a new instance of the <see cref="GPXException" /> class with a specified error message and a reference to the inner exception that is the cause of this exception. </summary>
    ''' <param name="msg"> The message that describes the error. </param>
    ''' <param name="innerException"> The exception that is the cause of the current exception, or a null reference (Nothing in Visual Basic) if no inner exception is specified. </param>
    Public Sub New(msg As String, innerException As Exception)
        MyBase.New(msg, innerException)
        _ErrNumber = ErrNumber.UnknownError
    End Sub

    ''' <summary> Initializes a new instance of the <see cref="GPXException" /> class with a specified error message and a reference to the inner exception that is the cause of this exception. </summary>
    ''' <param name="ex"> The error description code. </param>
    ''' <param name="msg"> The message that describes the error. </param>
    ''' <param name="innerException"> The exception that is the cause of the current exception, or a null reference (Nothing in Visual Basic) if no inner exception is specified. </param>
    Public Sub New(ex As ErrNumber, msg As String, innerException As Exception)
        MyBase.New(msg, innerException)
        _ErrNumber = ex
    End Sub

    ''' <summary> Return error number. </summary>
    ''' <value> Error number. </value>
    Public ReadOnly Property ErrorNumber As ErrNumber
        Get
            Return _ErrNumber
        End Get
    End Property

    ''' <summary> Return error description. </summary>
    ''' <param name="exNumber"> Error number. </param>
    ''' <returns> The Error description. </returns>
    Public Shared Function TranslateErrNumber(ByVal exNumber As ErrNumber) As String
        Select Case exNumber
            Case ErrNumber.NoError
                Return _Resources(ResourceIndex.NoError)
            Case ErrNumber.UnknownError
                Return _Resources(ResourceIndex.UnknownError)
            Case ErrNumber.FileNotFound
                Return _Resources(ResourceIndex.FileNotFound)
            Case ErrNumber.FileNameIsEmpty
                Return _Resources(ResourceIndex.FileNameIsEmpty)
            Case ErrNumber.FileParseError
                Return _Resources(ResourceIndex.FileParseError)
            Case Else
                Return String.Format(_Resources(ResourceIndex.UnknownErrNumber), exNumber)
        End Select
    End Function

    ''' <summary> Return error description for current message. </summary>
    ''' <returns> The Error description. </returns>
    Public Function Description() As String
        Return TranslateErrNumber(_ErrNumber)
    End Function

End Class

End Namespace
