' Builds approximate coordinates for new stations by propagating positions outward from known
' stations through the observations, before any adjustment runs. The constructor loads station
' approximations and marks every station in the NewStation state as unknown both horizontally and
' vertically. It then runs up to three phases in a fixed order: GPS baselines (Geodetic projects),
' height differences (Geodetic or Local3d), then horizontal observations with direction-set
' orientation. Each phase reloads only its own observation type and repeats passes until one
' solves nothing, removing used observations and solved station ids. HasKnown reads the shared
' unknown sets, and callers check results through ProcessData and IsStationComputed.
Imports NetistFull.Adjustment
Imports NetistFull.Coordinates
Imports MatLibO

Namespace COGO
    Public Class ApproximateComputation
        Private _prj As INetistProject

        ''' <summary>
        ''' Holds the stations and the current phase's observations; the solve methods overwrite its
        ''' coordinates (index 0 northing, 1 easting, 2 height) and remove observations they use.
        ''' </summary>
        Private data As Adjustment.Data
        ''' <summary>
        ''' Ids of stations still lacking a horizontal position (2D) or a height (1D); both start as
        ''' the NewStation stations and only shrink.
        ''' </summary>
        Private unknownSts2D, unknownSts1D As HashSet(Of Integer)
        ''' <summary>
        ''' Direction-set ids (taken from a direction's Connected(2)) whose orientation has not yet
        ''' been computed.
        ''' </summary>
        Private unknownSets As HashSet(Of Integer)

        Public Enum Position
            Horizontal
            Vertical
            Both
        End Enum

        Public ReadOnly Property Project As INetistProject
            Get
                Return _prj
            End Get
        End Property

        Public ReadOnly Property ProcessData As Adjustment.Data
            Get
                Return data
            End Get
        End Property

        Public ReadOnly Property HasUnknownStations() As Boolean
            Get
                Select Case _prj.ProjectOptions.NetistProjectType
                    ' Project types not listed here, such as Local3d, report True regardless of
                    ' the sets.
                    Case NetistOptions.ProjectType.Geodetic : Return unknownSts2D.Count > 0 Or unknownSts1D.Count > 0
                    Case NetistOptions.ProjectType.Horizontal : Return unknownSts2D.Count > 0
                    Case NetistOptions.ProjectType.Vertical : Return unknownSts1D.Count > 0
                    Case Else : Return True
                End Select
            End Get
        End Property

        Public Sub New(ByVal prj As GeoProject)
            _prj = prj
            data = New Adjustment.Data(_prj.ProjectOptions)
            With prj.DataBaseEditor.ApproximatesReader
                .GetStationApproxCoordinates(data)

                unknownSts2D = New HashSet(Of Integer)
                unknownSts1D = New HashSet(Of Integer)
                For Each st As KeyValuePair(Of Integer, Station) In data.Stations
                    ' Only NewStation stations start unknown; every other station is treated as
                    ' known in both dimensions from the start.
                    If st.Value.StationState = Station.State.NewStation Then
                        unknownSts2D.Add(st.Key)
                        unknownSts1D.Add(st.Key)
                    End If
                Next
                If prj.ProjectOptions.NetistProjectType = NetistOptions.ProjectType.Geodetic Then
                    ' Each phase clears and refills the list with one observation type, because
                    ' the queries below cast every element to that type.
                    data.Observations.Clear()
                    .FillOnlyGpsObservations(data)
                    ' The list order decides which matching observation FirstOrDefault picks in
                    ' each pass.
                    data.Observations.SuffleList()
                    ' Runs before the other phases, so stations fixed here are already known to
                    ' the vertical and horizontal solves.
                    FindApproximateGpsCoordinates()
                End If
                If prj.ProjectOptions.NetistProjectType = NetistOptions.ProjectType.Geodetic _
                            Or prj.ProjectOptions.NetistProjectType = NetistOptions.ProjectType.Local3d Then
                    data.Observations.Clear()
                    .FillOnlyVerticalObservations(data)
                    data.Observations.SuffleList()
                    ' Only stations still in unknownSts1D get heights here, so GPS-derived heights
                    ' are kept.
                    FindApproximateVerticalCoordinates()
                End If

                data.Observations.Clear()
                .FillOnlyHorizontalObservations(data)

                unknownSets = New HashSet(Of Integer)
                ' A direction whose two ends are both known has its set computed at once;
                ' otherwise its set id is queued for FindApproximateDirectionSets.
                For Each d As Direction In data.Observations.OfType(Of Direction)()
                    If HasKnown(d, Edges.AtAndTargetHorizontal) Then
                        d.ConnectComputeDirectionSet(data, Dimension.Projected2D)
                    Else
                        Dim c As Integer = d.ConnectOnlyDirSet(data)
                        If Not unknownSets.Contains(c) Then
                            unknownSets.Add(c)
                        End If
                    End If
                Next

                data.Observations.SuffleList()
                FindApproximateHorizontalCoordinates()

                ' Observations are cleared, leaving only stations and their coordinates for the
                ' results dialog.
                data.Observations.Clear()
                If prj.ProjectOptions.UsedCoordinateType = NetistOptions.CoordinateType.Geodetic Then
                    For Each st As Station In data.Stations.Values
                        ' Each station's projected northing, easting and height are replaced in
                        ' place by latitude and longitude in degrees and ellipsoid height.
                        Dim geo As GeodeticCoord = New ProjectedCoord(st.Coordinates(0), st.Coordinates(1), st.Coordinates(2)).Convert(data.ProjectionFormula)
                        st.Coordinates(0) = geo.Latitude(GeodeticCoord.Unit.Degrees)
                        st.Coordinates(1) = geo.Longitude(GeodeticCoord.Unit.Degrees)
                        st.Coordinates(2) = geo.EllipsoidHeight
                    Next
                End If
            End With
        End Sub

        Public Sub ShowResults()
            Using f As New ApproximateResults(Me)
                f.ShowDialog(_prj)
            End Using
        End Sub

#Region "Compute Methods"
        ''' <summary>
        ''' Orients each pending direction set from the first direction in it whose two ends are
        ''' known; solved ids are collected and removed after the loop because a HashSet cannot
        ''' change while being enumerated.
        ''' </summary>
        Private Sub FindApproximateDirectionSets()
            Dim solvedSets As New List(Of Integer)
            For Each cs As Integer In unknownSets
                Dim dirBase As Direction = CType((From ob As Observation In data.Observations Where ob.ObservationType = Observation.Type.Direction AndAlso ob.Connected(2) = cs AndAlso HasKnown(ob, Edges.AtAndTargetHorizontal)).FirstOrDefault, Direction)
                If dirBase IsNot Nothing Then
                    dirBase.ComputeOnlyDirSet(data, Dimension.Projected2D)
                    solvedSets.Add(cs)
                End If
            Next
            For Each c As Integer In solvedSets
                unknownSets.Remove(c)
            Next
        End Sub

        ''' <summary>
        ''' Each pass first tries to orient pending direction sets, since newly solved stations may
        ''' make a set computable, then tries every 2D-unknown station.
        ''' </summary>
        Private Sub FindApproximateHorizontalCoordinates()
            Dim newSolved As Boolean
            Dim solvedSts As List(Of Integer)
            Do
                If unknownSets.Count > 0 Then
                    FindApproximateDirectionSets()
                End If

                newSolved = False
                solvedSts = New List(Of Integer)
                For Each uns As Integer In unknownSts2D
                    ' Needs one observation linking the station to known stations and a second,
                    ' different one that TryIntersect accepts with it; both are then removed so
                    ' later passes cannot reuse them.
                    Dim firstObs As Observation = (From ob As Observation In data.Observations Where ValidHorizontalObservation(ob, uns)).FirstOrDefault
                    If firstObs IsNot Nothing Then
                        Dim firstInt As Intersecting = Intersecting.Create(uns, firstObs, data)
                        Dim secondObs As Observation = (From ob As Observation In data.Observations Where ob IsNot firstObs AndAlso ValidHorizontalObservation(ob, uns) AndAlso firstInt.TryIntersect(Intersecting.Create(uns, DirectCast(ob, TerrestrialObservation), data), data.Stations)).FirstOrDefault
                        If secondObs IsNot Nothing Then
                            data.Observations.Remove(firstObs)
                            data.Observations.Remove(secondObs)
                            solvedSts.Add(uns)
                            newSolved = True
                        End If
                    End If
                Next
                For Each c As Integer In solvedSts
                    unknownSts2D.Remove(c)
                Next
            Loop Until Not newSolved
        End Sub

        Private Sub FindApproximateGpsCoordinates()
            Dim newSolved As Boolean
            Dim solvedSts As List(Of Integer)
            Do
                newSolved = False
                solvedSts = New List(Of Integer)
                For Each uns As Integer In unknownSts2D
                    ' Matches a baseline with the unknown at the at-end and a known target, or the
                    ' unknown as target and a known at-end; And binds tighter than OrElse here.
                    Dim gpsObs As GPSBaseline = (From ob As GPSBaseline In data.Observations Where _
                                                 ob.Connected(0) = uns And HasKnown(ob, Edges.TargetStationHorizontal) _
                                                 OrElse ob.Connected(1) = uns And HasKnown(ob, Edges.AtStationHorizontal)).FirstOrDefault
                    If gpsObs IsNot Nothing Then
                        Dim castA As ProjectedCoord
                        ' The known end is whichever of the two connected stations is not the
                        ' unknown one.
                        If gpsObs.Connected(1) = uns Then
                            Dim coordA As Double() = data.Stations(gpsObs.Connected(0)).Coordinates
                            castA = New ProjectedCoord(coordA(0), coordA(1), coordA(2))
                        Else
                            Dim coordB As Double() = data.Stations(gpsObs.Connected(1)).Coordinates
                            castA = New ProjectedCoord(coordB(0), coordB(1), coordB(2))
                        End If
                        ' The baseline components are geocentric differences, so the known point
                        ' goes to geocentric X, Y, Z before the vector is applied and is converted
                        ' back afterwards.
                        Dim geocA As GeocentricCoord = castA.Convert(data.Ellipsoid, data.ProjectionFormula)
                        ' The vector runs from the at-station to the target: if the known
                        ' at-station has X = 1000 and DX = 25, the unknown target gets X = 1025;
                        ' from a known target at 1025 the unknown at-station gets 1000.
                        If gpsObs.Connected(1) = uns Then
                            geocA.X += gpsObs.ObservedVector(GPSBaseline.VectorComponent.DX)
                            geocA.Y += gpsObs.ObservedVector(GPSBaseline.VectorComponent.DY)
                            geocA.Z += gpsObs.ObservedVector(GPSBaseline.VectorComponent.DZ)
                        Else
                            geocA.X -= gpsObs.ObservedVector(GPSBaseline.VectorComponent.DX)
                            geocA.Y -= gpsObs.ObservedVector(GPSBaseline.VectorComponent.DY)
                            geocA.Z -= gpsObs.ObservedVector(GPSBaseline.VectorComponent.DZ)
                        End If
                        castA = geocA.Convert(data.Ellipsoid, data.ProjectionFormula)
                        With data.Stations(uns)
                            .Coordinates(0) = castA.Northing
                            .Coordinates(1) = castA.Easting
                            .Coordinates(2) = castA.EllipsoidHeight
                        End With
                        data.Observations.Remove(gpsObs)
                        solvedSts.Add(uns)
                        newSolved = True
                    End If
                Next
                ' A baseline fixes the full 3D position, so the station leaves both unknown sets.
                For Each c As Integer In solvedSts
                    unknownSts2D.Remove(c)
                    unknownSts1D.Remove(c)
                Next
            Loop Until Not newSolved
        End Sub

        Private Sub FindApproximateVerticalCoordinates()
            Dim newSolved As Boolean
            Dim solvedSts As List(Of Integer)
            Do
                newSolved = False
                solvedSts = New List(Of Integer)
                For Each uns As Integer In unknownSts1D
                    ' Same end-matching as the GPS query, but against the vertical unknown set.
                    Dim vertDifObs As HeightDifference = (From ob As HeightDifference In data.Observations Where _
                                                          ob.Connected(0) = uns And HasKnown(ob, Edges.TargetStationVertical) _
                                                          OrElse ob.Connected(1) = uns And HasKnown(ob, Edges.AtStationVertical)).FirstOrDefault
                    If vertDifObs IsNot Nothing Then
                        ' The difference runs from at-station to target: a known at-height of
                        ' 100.0 with an observed 2.5 gives the target 102.5, and a known target of
                        ' 102.5 gives the at-station 100.0.
                        If vertDifObs.Connected(1) = uns Then
                            Dim z As Double = data.Stations(vertDifObs.Connected(0)).Coordinates(2)
                            data.Stations(uns).Coordinates(2) = z + vertDifObs.ObservedValue
                        Else
                            Dim z As Double = data.Stations(vertDifObs.Connected(1)).Coordinates(2)
                            data.Stations(vertDifObs.Connected(0)).Coordinates(2) = z - vertDifObs.ObservedValue
                        End If

                        data.Observations.Remove(vertDifObs)
                        solvedSts.Add(uns)
                        newSolved = True
                    End If
                Next
                For Each c As Integer In solvedSts
                    unknownSts1D.Remove(c)
                Next
            Loop Until Not newSolved
        End Sub
#End Region

#Region "Helper Methods"
        Private Enum Edges
            AtStationHorizontal
            TargetStationHorizontal
            AtAndTargetHorizontal
            AtStationVertical
            TargetStationVertical
            Backsight
            DirectionSet
        End Enum

        ''' <summary>
        ''' Decides whether an observation can place station sIndex from known stations; any other
        ''' observation type throws, so only horizontal observations may be in the list when it is
        ''' called.
        ''' </summary>
        Private Function ValidHorizontalObservation(ByVal obs As TerrestrialObservation, ByVal sIndex As Integer) As Boolean
            Dim atSt As Boolean = HasKnown(obs, Edges.AtStationHorizontal) AndAlso obs.Connected(1) = sIndex
            Select Case obs.ObservationType
                Case Observation.Type.Azimuth : Return atSt
                ' A direction also needs its set oriented, otherwise its bearing is not yet fixed.
                Case Observation.Type.Direction : Return atSt AndAlso HasKnown(obs, Edges.DirectionSet)
                ' A distance works from either end as long as the other end is known.
                Case Observation.Type.HorizontalDistance : Return atSt OrElse (HasKnown(obs, Edges.TargetStationHorizontal) AndAlso obs.Connected(0) = sIndex)
                ' An angle at a known station works when the unknown is at Connected(1) with
                ' Connected(2) known, or the unknown is at Connected(2) with Connected(1) known.
                Case Observation.Type.HorizontalAngle : Return atSt AndAlso HasKnown(obs, Edges.Backsight) OrElse (HasKnown(obs, Edges.AtStationHorizontal) AndAlso obs.Connected(2) = sIndex AndAlso HasKnown(obs, Edges.TargetStationHorizontal))
                Case Else : Throw New Exception("Horizontal Obs Only")
            End Select
        End Function

        Public Function IsStationComputed(ByVal id As Integer, ByVal pos As Position) As Boolean
            If pos = Position.Horizontal Then
                Return Not unknownSts2D.Contains(id)
            ElseIf pos = Position.Vertical Then
                Return Not unknownSts1D.Contains(id)
            Else
                ' Both returns True only when the station is absent from both unknown sets.
                Return Not (unknownSts1D.Contains(id) Or unknownSts2D.Contains(id))
            End If
        End Function

        ''' <summary>
        ''' Maps each edge to a Connected index: 0 is the at-station, 1 the target, 2 the backsight
        ''' station or direction-set id; an unlisted edge prints a message and returns False.
        ''' </summary>
        Private Function HasKnown(ByVal obs As Observation, ByVal edge As Edges) As Boolean
            Select Case edge
                Case Edges.AtStationHorizontal : Return Not unknownSts2D.Contains(obs.Connected(0))
                Case Edges.TargetStationHorizontal : Return Not unknownSts2D.Contains(obs.Connected(1))
                Case Edges.AtAndTargetHorizontal : Return Not unknownSts2D.Contains(obs.Connected(0)) And Not unknownSts2D.Contains(obs.Connected(1))
                Case Edges.AtStationVertical : Return Not unknownSts1D.Contains(obs.Connected(0))
                Case Edges.TargetStationVertical : Return Not unknownSts1D.Contains(obs.Connected(1))
                Case Edges.Backsight : Return Not unknownSts2D.Contains(obs.Connected(2))
                Case Edges.DirectionSet : Return Not unknownSets.Contains(obs.Connected(2))
                Case Else : Console.WriteLine("Error") : Return False
            End Select
        End Function
#End Region
    End Class
End Namespace
