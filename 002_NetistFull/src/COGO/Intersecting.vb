' Computes approximate planar coordinates for a target station from two observations that reach
' it. Create wraps a direction, azimuth or horizontal angle as an IntersectingAzimuth holding an
' azimuth in radians, wraps a horizontal distance as an IntersectingDistance, and returns Nothing
' for any other type. Calling TryIntersect on one object with another writes the target's
' coordinates into its Station through the Coordinates array. It returns False when the pair gives
' no result or the result is NaN. Azimuth pairs are solved by IntersectingAzimuth,
' azimuth–distance pairs by IntersectingDistance, and distance pairs are refused.
Namespace COGO

    Friend MustInherit Class Intersecting
        'contains the target information
        'contains observations
        'performs calculations

        'Fields
        Protected obs As Adjustment.TerrestrialObservation

        ''' <summary>
        ''' targetStationIndex is used only for horizontal angles, to pick which leg of the angle
        ''' points at the target.
        ''' </summary>
        Public Shared Function Create(targetStationIndex As Integer,
                                      obs As Adjustment.TerrestrialObservation,
                                      adjData As Adjustment.Data) As Intersecting
            Select Case obs.ObservationType
                Case Adjustment.Observation.Type.Direction
                    Return New IntersectingAzimuth(DirectCast(obs, Adjustment.Direction), adjData)
                Case Adjustment.Observation.Type.Azimuth
                    Return New IntersectingAzimuth(DirectCast(obs, Adjustment.Azimuth))
                Case Adjustment.Observation.Type.HorizontalAngle
                    Return New IntersectingAzimuth(targetStationIndex, DirectCast(obs, Adjustment.HorizontalAngle), adjData)
                Case Adjustment.Observation.Type.HorizontalDistance
                    Return New IntersectingDistance(DirectCast(obs, Adjustment.HorizontalDistance))
                Case Else
                    Return Nothing
            End Select
        End Function
        'returns whether succeded or not
        Public MustOverride Function TryIntersect(otherObs As Intersecting,
                                                  stations As Dictionary(Of Integer, Adjustment.Station)) As Boolean
        'properties
        Public ReadOnly Property IntersectingObservation As Adjustment.TerrestrialObservation
            Get
                Return obs
            End Get
        End Property

        Public ReadOnly Property IsAzimuth As Boolean
            Get
                Return obs.ObservationType = Adjustment.Observation.Type.Azimuth
            End Get
        End Property
        Public ReadOnly Property IsDistance As Boolean
            Get
                Return obs.ObservationType = Adjustment.Observation.Type.HorizontalDistance
            End Get
        End Property
    End Class


    Friend Class IntersectingAzimuth : Inherits Intersecting

        ''' <summary>
        ''' Adds the orientation of the direction's set, picked by Connected(2), to turn the
        ''' direction into an azimuth. It then converts gons with 2π/400, so 100 gon becomes π/2.
        ''' </summary>
        Public Sub New(direction As Adjustment.Direction, data As Adjustment.Data)
            'the intersecting observation is an azimuth
            Dim intAzimuth As Double = direction.ObservedValue + data.NuissanceDirectionSets(direction.Connected(2)).Value 'in Gons
            intAzimuth *= 2 * Math.PI / 400 'In radians
            obs = New Adjustment.Azimuth(direction.Connected(0), direction.Connected(1), intAzimuth, 1)
        End Sub
        Public Sub New(target As Integer, angle As Adjustment.HorizontalAngle, data As Adjustment.Data)
            'the intersecting observation is an azimuth
            Dim intAzimuth As Double 'in radians
            Dim axp As Adjustment.Station = data.Stations(angle.Connected(0))
            ' The azimuth from Connected(0) to the target is the planar azimuth to the other leg
            ' plus the angle when the target is Connected(1), or minus it when the target is
            ' Connected(2). A known azimuth of 1.0 rad and 50 gon (≈0.785 rad) give 1.785 rad. A
            ' target matching neither leg leaves intAzimuth at 0.
            If target = angle.Connected(1) Then
                Dim ayp As Adjustment.Station = data.Stations(angle.Connected(2))
                intAzimuth = GeodeticFunctions.AzimuthEquationPlanar(axp.Coordinates, ayp.Coordinates) + angle.ObservedValue * Math.PI / 200
            ElseIf target = angle.Connected(2) Then
                Dim axy As Adjustment.Station = data.Stations(angle.Connected(1))
                intAzimuth = GeodeticFunctions.AzimuthEquationPlanar(axp.Coordinates, axy.Coordinates) - angle.ObservedValue * Math.PI / 200
            End If
            obs = New Adjustment.Azimuth(angle.Connected(0), target, intAzimuth, 1)
        End Sub
        ''' <summary>
        ''' Only converts the observed value from gons to radians.
        ''' </summary>
        Public Sub New(azimuth As Adjustment.Azimuth)
            'the IntersectingAzimuth is an actual azimuth
            obs = New Adjustment.Azimuth(azimuth.Connected(0), azimuth.Connected(1), azimuth.ObservedValue * Math.PI / 200, 1)
        End Sub

        Public Overrides Function TryIntersect(otherObs As Intersecting, stations As Dictionary(Of Integer, Adjustment.Station)) As Boolean
            ' Two azimuths from different stations give a forward intersection; azimuths from the
            ' same station are refused because they meet only at that station. The other azimuth's
            ' target is not compared with this one. A distance partner gets the pair handed back,
            ' and it never delegates again, so the calls cannot loop.
            If otherObs.IsAzimuth Then
                'true intersection
                'check to see if they share the same station
                If otherObs.IntersectingObservation.Connected(0) = obs.Connected(0) Then
                    'do nothing -> the calculation cannot be done, since both azimuths over the same point
                    Return False
                Else
                    'calculate intersection
                    Dim az As Adjustment.Azimuth = obs
                    Dim azIntersecting As Adjustment.Azimuth = otherObs.IntersectingObservation
                    Dim axp As Adjustment.Station = stations(az.Connected(0))
                    Dim ayp As Adjustment.Station = stations(azIntersecting.Connected(0))
                    Dim axy As Adjustment.Station = stations(az.Connected(1))
                    Dim α1 As Double = azIntersecting.ObservedValue
                    Dim αxy2 As Double = az.ObservedValue

                    Dim αyx As Double = GeodeticFunctions.AzimuthEquationPlanar(ayp.Coordinates, axp.Coordinates)
                    ' Applies the sine rule to the triangle formed by the two sighting stations
                    ' and the target: the base length times sin of the angle at the other station,
                    ' over sin of the angle at the target, gives the side from axp to the target.
                    Dim Sxy As Double = GeodeticFunctions.DistanceEquationPlanar(axp.Coordinates, ayp.Coordinates) * Math.Sin(α1 - αyx) / Math.Sin(α1 - αxy2 - Math.PI)
                    ' Index 0 moves with the cosine and index 1 with the sine, so azimuths count
                    ' from the coordinate-0 axis toward coordinate 1. Coordinates are written
                    ' before the NaN test, so on False the target already holds NaN.
                    axy.Coordinates(0) = axp.Coordinates(0) + Sxy * Math.Cos(αxy2)
                    axy.Coordinates(1) = axp.Coordinates(1) + Sxy * Math.Sin(αxy2)
                    'check for NaN error
                    If Double.IsNaN(axy.Coordinates(0)) Or Double.IsNaN(axy.Coordinates(1)) Then
                        Return False
                    Else
                        Return True
                    End If
                End If
            Else
                'false intersection
                Return otherObs.TryIntersect(Me, stations)
            End If
        End Function
    End Class

    Friend Class IntersectingDistance : Inherits Intersecting

        Public Sub New(dist As Adjustment.HorizontalDistance)
            obs = New Adjustment.HorizontalDistance(dist.Connected(0), dist.Connected(1), dist.ObservedValue, 1, 1)
        End Sub

        Public Overrides Function TryIntersect(otherObs As Intersecting, stations As Dictionary(Of Integer, Adjustment.Station)) As Boolean
            ' Treats any partner that is not a distance as an azimuth, since Create makes only
            ' these two kinds.
            If otherObs.IsDistance Then
                'two distances cannot intersect
                Return False
            Else
                'intersect the 2 object
                Dim az As Adjustment.Azimuth = otherObs.IntersectingObservation
                Dim axp As Adjustment.Station = stations(az.Connected(0))
                Dim axy As Adjustment.Station = stations(az.Connected(1))
                Dim yp As Double = axp.Coordinates(1)
                Dim xp As Double = axp.Coordinates(0)
                Dim ySx As Double 'The value from the intersection
                Dim αxy As Double = az.ObservedValue 'in radians
                ' When the azimuth starts at either end of the distance, the distance is itself
                ' the side to the target. P at (100, 200), azimuth π/2 and distance 50 give the
                ' target (100, 250).
                If az.Connected(0) = obs.Connected(0) Or az.Connected(0) = obs.Connected(1) Then
                    'intersect the other end of the distance
                    'the distance
                    ySx = obs.ObservedValue
                Else
                    Dim stationA As Adjustment.Station = stations(obs.Connected(1))
                    ' Station A is whichever end of the distance is not the target.
                    If stationA Is axy Then stationA = stations(obs.Connected(0))
                    Dim xa As Double = stationA.Coordinates(1)
                    Dim ya As Double = stationA.Coordinates(0)
                    Dim Sa As Double = obs.ObservedValue 'the distance
                    'calculating the ySx
                    Dim αxa As Double = GeodeticFunctions.AzimuthEquationPlanar(axp.Coordinates, stationA.Coordinates)
                    Dim Sxa As Double = GeodeticFunctions.DistanceEquationPlanar(axp.Coordinates, stationA.Coordinates)
                    ' x is the angle at P between A and the target, and the sine rule gives the
                    ' angle y at the target from Sxa·sin(x)/Sa. Math.Asin returns NaN when that
                    ' ratio exceeds 1 in size, and otherwise a value within ±π/2, so only one of
                    ' two possible points is taken. The angle at A is π − x − y, which makes the
                    ' side from P equal to Sa·sin(x+y)/sin(x).
                    Dim x As Double = αxa - αxy
                    Dim y As Double = Math.Asin(Sxa * Math.Sin(x) / Sa)
                    ySx = Sa / Math.Sin(x) * Math.Sin(x + y)
                End If
                'let's start the intersection
                axy.Coordinates(1) = yp + ySx * Math.Sin(αxy)
                axy.Coordinates(0) = xp + ySx * Math.Cos(αxy)
                'check for NaN error
                If Double.IsNaN(axy.Coordinates(0)) Or Double.IsNaN(axy.Coordinates(1)) Then
                    ' A NaN from Asin ends here, after the target's coordinates have already been
                    ' overwritten.
                    Return False
                Else
                    Return True
                End If
            End If

        End Function
    End Class

End Namespace
