' Provides geographic coordinates and a family of waypoint types. The shared math covers
' great-circle distance, finding the point reached from a start, a distance and a bearing, and
' picking one waypoint from a set as its statistical center. Distance returns kilometres, and
' WayPointEx.Contains compares that value directly with a Radius that is also in kilometres.
' FindStatisticLogicalCenter builds a temporary WayPointContainer for each waypoint, fills each
' one with the waypoints inside its radius, keeps the fullest, asks each for its closest pair and
' disposes every container on exit. The remaining classes form a GPSPoint hierarchy whose
' conversion operators copy position, name and radius between tracking and plain waypoint forms.
Option Strict On
Option Explicit On
Option Infer Off

Namespace RenraRia.Types

    Public Class GPSCoordinate

#Region "  CONSTANTS  "

        ''' <summary>
        ''' EarthRadius is in metres and is used only by CalculateDerivedPosition; Distance uses its
        ''' own radius of 6378.388 km instead.
        ''' </summary>
        Public Class UnitConstants
            ' Multiply an angle in degrees by this constant to convert it to radians.
            Public Shared ReadOnly DegreesToRadians As Double = Math.PI / 180
            ' Multiply an angle in radians by this constant to convert it to degrees.
            Public Shared ReadOnly RadiansToDegrees As Double = 180 / Math.PI
            ' The Earth's equatorial radius in meters.
            Public Shared ReadOnly EarthRadius As Double = 6378137 ' Meters.
            ''' <summary>
            ''' Serves as the modulus that wraps the computed longitude in CalculateDerivedPosition.
            ''' </summary>
            Public Shared ReadOnly TwoPi As Double = Math.PI * 2
        End Class

#End Region

#Region "  PROPERTIES  "

        Public Property Latitude As Latitude
        Public Property Longitude As Longitude
        Public Property Altitude As Double

#End Region

#Region "  CONSTRUCTORS  "

        ''' <summary>
        ''' Altitude keeps its default of 0 here.
        ''' </summary>
        Public Sub New()
            Latitude = New Latitude()
            Longitude = New Longitude()
        End Sub

        Public Sub New(lat As Double,
                       lon As Double,
                       Optional alt As Double = 0.0R)
            Latitude = New Latitude(lat)
            Longitude = New Longitude(lon)
            Altitude = alt
        End Sub

        Public Sub New(lat As Latitude,
                       lon As Longitude,
                       Optional alt As Double = 0.0R)
            Latitude = lat
            Longitude = lon
            Altitude = alt
        End Sub

#End Region

#Region "  MATH FUNCTIONS  "

        ''' <summary>
        ''' Uses the spherical law of cosines on a sphere of 6378.388 km, so the result is in
        ''' kilometres; for example, two equator points 1° of longitude apart give acos(cos 1°) =
        ''' 0.017453 rad × 6378.388 ≈ 111.3 km. Neither argument may be Nothing.
        ''' </summary>
        Public Shared Function Distance(point1 As GPSCoordinate,
                                        point2 As GPSCoordinate) As Double
            ' KM = 6378.388 * acos( sin(lat1) * sin(lat2) + cos(lat1) * cos (lat2) * cos(long2 - long1) ) 
            Return Math.Abs(6378.388 * Math.Acos(Math.Sin(point1.Latitude.toRAD) * Math.Sin(point2.Latitude.toRAD) + Math.Cos(point1.Latitude.toRAD) * Math.Cos(point2.Latitude.toRAD) * Math.Cos(point2.Longitude.toRAD - point1.Longitude.toRAD)))
        End Function

        Public Shared Function CalculateDerivedPosition(source As GPSCoordinate,
                                                        distanceMeters As Double,
                                                        bearingDegrees As Double) As GPSCoordinate
            ' This function will calculate the destination Location, given a start point, a distance(in meters), and a bearing(in degrees).
            ' 
            '     φ2 = asin( sin φ1 ⋅ cos δ + cos φ1 ⋅ sin δ ⋅ cos θ ) 
            '     λ2 = λ1 + atan2( sin θ ⋅ sin δ ⋅ cos φ1, cos δ − sin φ1 ⋅ sin φ2 ) 
            '
            ' where φ is latitude, λ is longitude, θ is the bearing (clockwise from north), 
            ' δ is the angular distance d/R; d being the distance travelled, R the earth’s radius
            '
            ' All angles need to be converted to radians before calculating, and the result need to be
            ' converted back to degrees.
            '
            ' See http://www.movable-type.co.uk/scripts/latlong.html for more on the math formulas.
            Dim delta As Double,
                lambda As Double,
                theta As Double,
                phi1 As Double,
                phi2 As Double,
                bearing As Double,
                adjustedHeading As Double

            ' Worked example: start (0, 0) with bearing 90 and 111319.5 m gives delta ≈ 0.017453
            ' rad (1°); phi2 = asin(sin δ · cos 90°) = 0, the atan2 term equals δ, so the result
            ' is latitude 0, longitude 1, keeping the source altitude.
            phi1 = source.Latitude.toDouble * UnitConstants.DegreesToRadians
            lambda = source.Longitude.toDouble * UnitConstants.DegreesToRadians
            delta = distanceMeters / UnitConstants.EarthRadius
            theta = bearingDegrees * UnitConstants.DegreesToRadians

            phi2 = Math.Asin(Math.Sin(phi1) * Math.Cos(delta) + Math.Cos(phi1) * Math.Sin(delta) * Math.Cos(theta))

            bearing = Math.Atan2(Math.Sin(theta) * Math.Sin(delta) * Math.Cos(phi1), Math.Cos(delta) - Math.Sin(phi1) * Math.Sin(phi2))
            ' Shifting by π, taking Mod 2π and shifting back keeps longitude within −π..π while
            ' lambda + bearing + π is non-negative; for example, 179° + 2° gives 181° + 180° =
            ' 361°, Mod 360° = 1°, then − 180° = −179°.
            adjustedHeading = ((lambda + bearing + Math.PI) Mod UnitConstants.TwoPi) - Math.PI

            Return New GPSCoordinate(phi2 * UnitConstants.RadiansToDegrees,
                                     adjustedHeading * UnitConstants.RadiansToDegrees,
                                     source.Altitude)
        End Function
        ''' <summary>
        ''' The collection is enumerated twice, so it must yield the same items each time. For
        ''' example, if A's radius reaches A and B, B reaches only B and C reaches only C, then only
        ''' A's container survives, with two items, and the result comes from A's closest pair.
        ''' </summary>
        Public Shared Function FindStatisticLogicalCenter(ByVal collection As IEnumerable(Of WayPointEx)) As GPSCoordinate
            Dim container As New List(Of WayPointContainer),
                containers As List(Of WayPointContainer),
                shortestDistanceBetweenContainedItems As Double,
                calculatedNearestDistanceBetweenItems As Double,
                maxGroupItems As Integer

            Dim nearestWayPoint As WayPointEx,
                candidate As WayPointEx

            Try
                For Each wpx As WayPointEx In collection
                    container.Add(New WayPointContainer With {.WayPoint = wpx})
                Next
                ' Add the contained items to correct container list.
                For Each wpx As WayPointEx In collection
                    ' Every waypoint is tested against every container with one Distance call
                    ' each, so the work grows with the square of the count; a waypoint also lands
                    ' in its own container whenever its distance to itself is within its radius.
                    For i As Integer = 0 To container.Count - 1
                        If container(i).WayPoint.Contains(wpx) Then
                            container(i).ContainedItems.Add(wpx)
                        End If
                    Next
                Next
                ' Keep the containers with the most contained items.
                maxGroupItems = 0
                containers = New List(Of WayPointContainer)
                For i As Integer = 0 To container.Count - 1
                    Select Case container(i).ContainedItems.Count
                        Case Is > maxGroupItems
                            maxGroupItems = container(i).ContainedItems.Count
                            containers.Clear()
                            containers.Add(container(i))
                        Case maxGroupItems
                            containers.Add(container(i))
                    End Select
                Next

                ' Find the nearest contained items in the containers.
                nearestWayPoint = Nothing
                shortestDistanceBetweenContainedItems = Double.MaxValue
                For i As Integer = 0 To containers.Count - 1
                    candidate = Nothing
                    calculatedNearestDistanceBetweenItems = containers(i).FindNearestDistanceBetweenContainedItems(candidate)
                    Select Case True
                        ' With Select Case True, either condition selects this branch: the
                        ' Double.MaxValue sentinel makes the first container always win, and after
                        ' that only a strictly shorter distance replaces the choice.
                        Case shortestDistanceBetweenContainedItems = Double.MaxValue, calculatedNearestDistanceBetweenItems < shortestDistanceBetweenContainedItems
                            shortestDistanceBetweenContainedItems = calculatedNearestDistanceBetweenItems
                            nearestWayPoint = candidate
                        ' On an equal distance, either a smaller radius or a higher priority is
                        ' enough to replace the current choice, so a later candidate can win on
                        ' priority despite a larger radius.
                        Case calculatedNearestDistanceBetweenItems = shortestDistanceBetweenContainedItems
                            ' When equal shortest distances exist between 2 different waypoints, compare radius then priority.
                            If candidate.Radius < nearestWayPoint.Radius OrElse candidate.Priority > nearestWayPoint.Priority Then
                                shortestDistanceBetweenContainedItems = calculatedNearestDistanceBetweenItems
                                nearestWayPoint = candidate
                            End If
                    End Select
                Next

                ' Nothing results when the collection is empty or when the winning container
                ' reported no waypoint.
                If nearestWayPoint Is Nothing Then Return Nothing
                Return nearestWayPoint.GPS
            Finally
                ' Runs on both return and exception; each Dispose drops the container's list and
                ' WayPoint, and the kept list holds the same objects but is not used afterwards.
                For Each c As WayPointContainer In container
                    c.Dispose()
                Next
                container.Clear()
            End Try
        End Function
        ''' <summary>
        ''' A Nothing waypoint acts as no filter and returns every point in enumeration order;
        ''' otherwise membership is Contains, which compares the distance in kilometres with Radius.
        ''' </summary>
        Public Shared Function FindPointsInWayPoints(waypoint As WayPointEx,
                                                     points As IEnumerable(Of GPSPoint)) As List(Of GPSPoint)
            ' Returns all points in the collection that are contained by the waypoint.
            ' If no point is inside the waypoint, then it returns an empty list.
            Dim wayPoints As New List(Of GPSPoint)
            For Each wpx As GPSPoint In points
                If waypoint Is Nothing Then
                    wayPoints.Add(wpx)
                    Continue For
                End If
                If waypoint.Contains(wpx) Then wayPoints.Add(wpx)
            Next
            Return wayPoints
        End Function
        ''' <summary>
        ''' Same rule as the GPSPoint overload, applied to WayPointEx items.
        ''' </summary>
        Public Shared Function FindPointsInWayPoints(waypoint As WayPointEx,
                                                     points As IEnumerable(Of WayPointEx)) As List(Of WayPointEx)
            ' Returns all points in the collection that are contained by the waypoint.
            ' If no point is inside the waypoint, then it returns an empty list.
            Dim wayPoints As New List(Of WayPointEx)
            For Each wpx As WayPointEx In points
                If waypoint Is Nothing Then
                    wayPoints.Add(wpx)
                    Continue For
                End If
                If waypoint.Contains(wpx) Then wayPoints.Add(wpx)
            Next
            Return wayPoints
        End Function

#End Region

#Region "  OPERATOR OVERLOADs  "
        ' # Equality # Operators.
        Public Shared Operator =(left As GPSCoordinate,
                                 right As GPSCoordinate) As Boolean
            ' Compares degrees and altitude with exact floating-point equality; both operands must
            ' be non-Nothing because their properties are read directly.
            Return left.Latitude.toDouble = right.Latitude.toDouble AndAlso
                   left.Longitude.toDouble = right.Longitude.toDouble AndAlso
                   left.Altitude = right.Altitude
        End Operator
        ''' <summary>
        ''' The exact negation of the = operator, by De Morgan's law.
        ''' </summary>
        Public Shared Operator <>(left As GPSCoordinate,
                                  right As GPSCoordinate) As Boolean
            Return left.Latitude.toDouble <> right.Latitude.toDouble OrElse
                   left.Longitude.toDouble <> right.Longitude.toDouble OrElse
                   left.Altitude <> right.Altitude
        End Operator
        ''' <summary>
        ''' Tests the same three fields as the = operator, but returns False instead of failing when
        ''' given Nothing or another type.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean
            If obj Is Nothing Then
                Return False
            End If

            Dim c As GPSCoordinate = TryCast(obj, GPSCoordinate)
            If c Is Nothing Then
                Return False
            End If

            Dim GPSVar As GPSCoordinate = CType(obj, GPSCoordinate)
            If Me.Latitude.toDouble <> GPSVar.Latitude.toDouble OrElse
               Me.Longitude.toDouble <> GPSVar.Longitude.toDouble OrElse
               Me.Altitude <> GPSVar.Altitude Then
                Return False
            End If
            Return True
        End Function
        ''' <summary>
        ''' Only the components flagged in mode are compared; for example, Equality.Latitude Or
        ''' Equality.Longitude ignores altitude, and a mode of 0 returns True for any GPSCoordinate.
        ''' </summary>
        Public Overloads Function Equals(obj As Object,
                                         mode As Equality) As Boolean
            If obj Is Nothing Then Return False
            Dim c As GPSCoordinate = TryCast(obj, GPSCoordinate)
            If c Is Nothing Then Return False
            Dim GPSVar As GPSCoordinate = CType(obj, GPSCoordinate)
            If ((mode And Equality.Latitude) <> 0) AndAlso Me.Latitude.toDouble <> GPSVar.Latitude.toDouble Then Return False
            If ((mode And Equality.Longitude) <> 0) AndAlso Me.Longitude.toDouble <> GPSVar.Longitude.toDouble Then Return False
            If ((mode And Equality.Altitude) <> 0) AndAlso Me.Altitude <> GPSVar.Altitude Then Return False
            Return True
        End Function

        <Flags>
        Public Enum Equality
            ''' <summary>
            ''' All equals 7, the union of the three single-bit flags.
            ''' </summary>
            All = Latitude Or Longitude Or Altitude
            Latitude = 1
            Longitude = 2
            Altitude = 4
        End Enum

#End Region

    End Class

    ''' <summary>
    ''' Pairs one waypoint with the waypoints found inside its radius; FindStatisticLogicalCenter
    ''' fills ContainedItems directly through the property and disposes the container afterwards.
    ''' </summary>
    Public Class WayPointContainer
        Implements IDisposable

        Protected _Container As List(Of WayPointEx) = New List(Of WayPointEx)

        Public WayPoint As WayPointEx

        ''' <summary>
        ''' Returns the live list, so a caller's Add changes the container; after Dispose it returns
        ''' Nothing.
        ''' </summary>
        Public ReadOnly Property ContainedItems As List(Of WayPointEx)
            Get
                Return _Container
            End Get
        End Property

        ''' <summary>
        ''' Returns the contained item closest to WayPoint, keeping the first on ties because the
        ''' comparison is strict, or WayPoint itself when the list is empty.
        ''' </summary>
        Public Function FindNearestContainedItem() As WayPointEx
            Dim minDistance As Double = Double.MaxValue,
                distance As Double
            Dim nearestItem As WayPointEx = Nothing
            For Each wpx As WayPointEx In ContainedItems
                distance = GPSCoordinate.Distance(WayPoint.GPS, wpx.GPS)
                If distance < minDistance Then
                    minDistance = distance
                    nearestItem = wpx
                End If
            Next
            Return If(nearestItem Is Nothing, WayPoint, nearestItem)
        End Function
        ''' <summary>
        ''' Returns the smallest pair distance among contained items and reports, through the ByRef
        ''' argument, the waypoint chosen from that pair. An empty list throws; with a single item
        ''' the loops do not run, so it returns Double.MaxValue and Nothing.
        ''' </summary>
        Public Function FindNearestDistanceBetweenContainedItems(Optional ByRef nearestWayPoint As WayPointEx = Nothing) As Double
            Dim distance As Double,
                minDistance As Double = Double.MaxValue,
                ptr As WayPointEx = Nothing

            Select Case _Container.Count
                Case 0
                    Throw New ArgumentOutOfRangeException("")
                Case Else
                    ' The outer loop stops at Count − 2 and the inner loop starts at i, so an item
                    ' is also paired with itself; with 3 items, the pairs checked are (0,0), (0,1)
                    ' and (1,1).
                    For i As Integer = 0 To _Container.Count - 2
                        For j As Integer = i To _Container.Count - 2
                            distance = GPSCoordinate.Distance(_Container(i).GPS, _Container(j).GPS)
                            If distance < minDistance Then
                                minDistance = distance
                                ' When i's radius is not larger, j is chosen only if i contains j,
                                ' and i is chosen otherwise; when i's radius is larger, j is
                                ' chosen in every branch.
                                If _Container(i).Radius <= _Container(j).Radius Then
                                    If _Container(i).Contains(_Container(j)) Then
                                        ptr = _Container(j)
                                    ElseIf _Container(j).Contains(_Container(i)) Then
                                        ptr = _Container(i)
                                    Else
                                        ptr = _Container(i)
                                    End If
                                Else
                                    If _Container(j).Contains(_Container(i)) Then
                                        ptr = _Container(j)
                                    ElseIf _Container(i).Contains(_Container(j)) Then
                                        ptr = _Container(j)
                                    Else
                                        ptr = _Container(j)
                                    End If
                                End If
                            End If
                            ' Exit Select leaves both loops at once, since no distance can beat
                            ' zero, and keeps the pointer set at that moment.
                            If minDistance = 0 Then Exit Select
                        Next
                    Next
            End Select
            nearestWayPoint = ptr
            Return minDistance
        End Function

#Region "  IDisposable Support  "
        ''' <summary>
        ''' Makes a second Dispose call do nothing.
        ''' </summary>
        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    ' After disposal, the container cannot be reused: ContainedItems is Nothing
                    ' and the Find methods would fail.
                    WayPoint = Nothing
                    _Container.Clear()
                    _Container = Nothing
                End If
            End If
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' GPS is Nothing until assigned; every distance and Contains call reads it directly.
    ''' </summary>
    Public MustInherit Class GPSPoint

        Public Overridable Property GPS As GPSCoordinate

    End Class

    Public Class TrackingPoint
        Inherits GPSPoint

        Public Time As DateTime

    End Class

    Public Class TrackingWayPoint
        Inherits TrackingPoint

        Public Name As String

        ''' <summary>
        ''' The conversion is narrowing because Time is dropped; the new WayPoint refers to the same
        ''' GPSCoordinate instance.
        ''' </summary>
        Public Shared Narrowing Operator CType(source As TrackingWayPoint) As WayPoint
            Dim tmp As New WayPoint
            tmp.GPS = source.GPS
            tmp.Name = source.Name
            Return tmp
        End Operator

    End Class

    Public Class TrackingWayPointEx
        Inherits TrackingWayPoint

        ''' <summary>
        ''' In kilometres, like WayPointEx.Radius, and carried over by the conversion below.
        ''' </summary>
        Public Radius As Double = 0.01

        ''' <summary>
        ''' Time is dropped, and Priority on the result stays at its default of 0.
        ''' </summary>
        Public Shared Narrowing Operator CType(source As TrackingWayPointEx) As WayPointEx
            Dim tmp As New WayPointEx
            tmp.GPS = source.GPS
            tmp.Name = source.Name
            tmp.Radius = source.Radius

            Return tmp
        End Operator

    End Class

    Public Class WayPoint
        Inherits GPSPoint

        Public Name As String

        ''' <summary>
        ''' The conversion is widening because nothing is lost; Time on the result keeps its default
        ''' DateTime value.
        ''' </summary>
        Public Shared Widening Operator CType(source As WayPoint) As TrackingWayPoint
            Dim tmp As New TrackingWayPoint
            tmp.GPS = source.GPS
            tmp.Name = source.Name
            Return tmp
        End Operator

    End Class

    Public Class WayPointEx
        Inherits WayPoint

        Public Radius As Double = 0.01 ' 0.01 Kilometer(KM) = 10 Meters.
        ''' <summary>
        ''' A higher value wins equal-distance ties in FindStatisticLogicalCenter.
        ''' </summary>
        Public Priority As Integer = 0

        ''' <summary>
        ''' A point exactly on the boundary counts as inside; for example, a point 5 m away gives
        ''' 0.005 ≤ 0.01, which is True.
        ''' </summary>
        Public Function Contains(point As GPSPoint) As Boolean
            Return GPSCoordinate.Distance(Me.GPS, point.GPS) <= Radius
        End Function

    End Class

End Namespace
