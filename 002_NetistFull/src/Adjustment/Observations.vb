' Models least-squares observations between two stations, and how each one feeds the normal
' equations and then reads them back. An observation is linearised into coefficient rows for its
' base and target station. ContributeToNormalEquations adds the weighted products of those rows
' into the station blocks of NormalEquations. Later, ComputeMyStatistics reads the same blocks to
' derive the adjusted variance and residual, and adds both to the per-type totals in
' data.Observations. Directions also carry one nuisance orientation unknown per station and set,
' which must be connected through ConnectComputeDirectionSet or ConnectOnlyDirSet before either
' normal-equation call.
Imports System.ComponentModel
Imports NetistFull.Adjustment
Imports MatLibO

Namespace Adjustment

    ''' <summary>
    ''' Common base for all observations. _conn holds keys into data.Stations, base first and target
    ''' second, and _type picks the statistics group the observation is counted in.
    ''' </summary>
    Public MustInherit Class Observation

        Protected _type As Observation.Type
        Protected _conn As Integer()

        Public ReadOnly Property Connected() As Integer()
            Get
                Return _conn
            End Get
        End Property
        Public ReadOnly Property ObservationType As Observation.Type
            Get
                Return _type
            End Get
        End Property

        ''' <summary>
        ''' The Description text is what GetObsTypeDescription returns for each member.
        ''' </summary>
        Public Enum Type As Integer
            <Description("Known Coordinates")> CoordinateObservation = 0
            <Description("Directions")> Direction = 1
            <Description("Horiz. Angles")> HorizontalAngle = 2
            <Description("Azimuths")> Azimuth = 3
            <Description("Slope Distances")> SlopeDistance = 4
            <Description("Horiz. Distances")> HorizontalDistance = 5
            <Description("Zenith Angles")> ZenithAngle = 6
            <Description("Spirit Levelling")> Levelling = 7
            <Description("Trig. Levelling")> TrigonometricLevelling = 8
            <Description("GNSS Baselines")> GpsBaseline = 9
        End Enum
        ''' <summary>
        ''' Looks up the DescriptionAttribute on the enum field named by type.ToString and returns
        ''' its text, or an empty string when that field carries no attribute.
        ''' </summary>
        Public Shared Function GetObsTypeDescription(ByVal type As System.Enum)
            Dim da As DescriptionAttribute = Attribute.GetCustomAttribute(type.GetType().GetField(type.ToString), GetType(DescriptionAttribute))
            If da Is Nothing Then : Return "" : Else : Return da.Description : End If
        End Function

        ''' <summary>
        ''' Each override rescales the observation's own standard deviation by a group factor, as
        ''' ObservationsCollection.ApplyAprioriVariances does for every member.
        ''' </summary>
        Public MustOverride Sub ApplyAprioriVariance(ByVal apriori As Double)

        ''' <summary>
        ''' ComputeMyStatistics later reads back the same positions this writes, so both must use
        ''' the same station indexing and dimension.
        ''' </summary>
        Public MustOverride Sub ContributeToNormalEquations(ByVal NQ As NormalEquations, ByVal data As Data, ByVal dimensions As Dimension)
        Public MustOverride Sub ComputeMyStatistics(ByVal NQ As NormalEquations, ByVal data As Data, ByVal dimensions As Dimension)

    End Class
    ''' <summary>
    ''' Two-station observation whose standard deviation, residual and adjusted variance are held in
    ''' working units: 10000 times the public unit for angular types and 100 times for distance and
    ''' levelling types. The public properties below divide these values back down.
    ''' </summary>
    Public MustInherit Class TerrestrialObservation : Inherits Observation

        Protected _obsValue As Double
        Protected _obsStd As Double
        ''' <summary>
        ''' Misclosure set by the linearisation, then corrected in the statistics step.
        ''' </summary>
        Protected _resValue As Double
        ''' <summary>
        ''' Variance of the adjusted observation, in the same squared working units as _obsStd. It
        ''' is written only by the statistics path.
        ''' </summary>
        Protected _adjVariance As Double

        ''' <summary>
        ''' Value this observation would have from the current station coordinates.
        ''' </summary>
        Public MustOverride Function ObservationFromCoordinates(ByVal data As Data, ByVal dimension As Dimension) As Double

        Public Sub New(ByVal atKey As Integer, ByVal targetKey As Integer, ByVal value As Double, ByVal sd As Double)
            ' Base station key, then target key. Subclasses may extend the array with further
            ' indices.
            ReDim _conn(1)
            _conn(0) = atKey
            _conn(1) = targetKey
            _obsValue = value
            _obsStd = sd
        End Sub

        'Materialising equation layer by primitive
        Protected Overridable Function GetCoefficientsAsVectors(ByVal coeff() As Double, _
                                                               ByVal dimension As Dimension) As Vector()
            ' Splits a flat coefficient row into a base-station vector and a target-station
            ' vector. Projected2D rows have four entries, two per station. Geodetic rows have six,
            ' three per station; Geodetic2D keeps entries 0-1 and 3-4 and drops 2 and 5. Any other
            ' dimension returns Nothing.
            Dim cos(1) As Vector
            Select Case dimension
                Case Adjustment.Dimension.Projected2D
                    cos(0) = New Vector(New Double() {coeff(0), coeff(1)})
                    cos(1) = New Vector(New Double() {coeff(2), coeff(3)})
                    Return cos
                Case Adjustment.Dimension.Geodetic2D
                    cos(0) = New Vector(New Double() {coeff(0), coeff(1)})
                    cos(1) = New Vector(New Double() {coeff(3), coeff(4)})
                    Return cos
                Case Adjustment.Dimension.Geodetic3D
                    cos(0) = New Vector(New Double() {coeff(0), coeff(1), coeff(2)})
                    cos(1) = New Vector(New Double() {coeff(3), coeff(4), coeff(5)})
                    Return cos
                Case Else
                    Return Nothing
            End Select
        End Function
        Protected Sub HelperAtAndTargetToNormalEquations(ByVal bValue As Double, ByVal ai As Vector, ByVal aj As Vector, _
                                                         ByVal NQ As NormalEquations, ByVal data As Data, _
                                                         ByVal dimension As Dimension)
            Dim _DoF As Integer
            Select Case dimension
                Case Adjustment.Dimension.Projected2D, Adjustment.Dimension.Geodetic2D
                    _DoF = 2
                Case Adjustment.Dimension.Geodetic3D
                    _DoF = 3
            End Select
            ' Weight is the inverse variance, so a standard deviation of 5 working units gives w =
            ' 0.04.
            Dim w As Double = 1 / _obsStd ^ 2
            Dim at_id As Integer = data.Stations(_conn(0)).NormalEquationIndex
            Dim tg_id As Integer = data.Stations(_conn(1)).NormalEquationIndex
            ' Each station owns _DoF consecutive unknowns starting at _DoF times its
            ' NormalEquationIndex. With index 3 in 2D, the block spans 6 to 7.
            Dim at_ini As Integer = _DoF * at_id
            Dim at_end As Integer = at_ini + _DoF - 1
            Dim tg_ini As Integer = _DoF * tg_id
            Dim tg_end As Integer = tg_ini + _DoF - 1
            ' Accumulates the four blocks of AᵀwA for the row [ai aj]: both diagonal station
            ' blocks and both cross blocks. This keeps Nxx symmetric, and a station shared by many
            ' observations sums all their contributions.
            With NQ.Nxx
                Dim m As Matrix = ai.Transpose * w * ai
                .AddSubMatrix(m, at_ini, at_end, at_ini, at_end)
                m = aj.Transpose * w * aj
                .AddSubMatrix(m, tg_ini, tg_end, tg_ini, tg_end)
                m = ai.Transpose * w * aj
                .AddSubMatrix(m, at_ini, at_end, tg_ini, tg_end)
                m = aj.Transpose * w * ai
                .AddSubMatrix(m, tg_ini, tg_end, at_ini, at_end)
            End With
            'Observation part
            With NQ.uxx
                ' Right-hand side aᵀ·w·bValue, added into each station's slice of uxx.
                Dim v As Vector = ai.Transpose * (w * bValue)
                .AddSubVector(v, at_ini, at_end)
                v = aj.Transpose * (w * bValue)
                .AddSubVector(v, tg_ini, tg_end)
            End With
        End Sub
        Protected Sub HelperObservationStatistics(ByVal ai As Vector, ByVal aj As Vector, ByVal Nq As NormalEquations, _
                                                  ByVal data As Data, ByVal dimension As Dimension)
            Dim _DoF As Integer
            Select Case dimension
                Case Adjustment.Dimension.Projected2D, Adjustment.Dimension.Geodetic2D
                    _DoF = 2
                Case Adjustment.Dimension.Geodetic3D
                    _DoF = 3
            End Select
            ' Uses the same block layout as HelperAtAndTargetToNormalEquations.
            Dim at_id As Integer = Me.BaseStation(data).NormalEquationIndex
            Dim tg_id As Integer = Me.TargetStation(data).NormalEquationIndex
            Dim at_ini As Integer = _DoF * at_id
            Dim at_end As Integer = at_ini + _DoF - 1
            Dim tg_ini As Integer = _DoF * tg_id
            Dim tg_end As Integer = tg_ini + _DoF - 1
            ' Only the upper cross block Nij is read. It stands in below for both cross terms.
            Dim Nai As Matrix = Nq.Nxx.GetSubMatrix(at_ini, at_end, at_ini, at_end)
            Dim Nij As Matrix = Nq.Nxx.GetSubMatrix(at_ini, at_end, tg_ini, tg_end)
            Dim Naj As Matrix = Nq.Nxx.GetSubMatrix(tg_ini, tg_end, tg_ini, tg_end)
            ' Variance of the linear function [ai aj] over the station blocks: ai·Nai·aiᵀ +
            ' aj·Naj·ajᵀ + 2·ai·Nij·ajᵀ. This assigns rather than adds, so subclasses must add any
            ' extra terms after calling it.
            Me._adjVariance = ai * Nai * ai.Transpose + aj * Naj * aj.Transpose _
                + (ai * Nij * aj.Transpose) * 2
            Dim uxi As Vector = Nq.uxx.GetSubVector(at_ini, at_end)
            Dim uxj As Vector = Nq.uxx.GetSubVector(tg_ini, tg_end)
            ' Subtracts the row times the uxx slices from the misclosure, so _resValue must still
            ' hold the linearisation value here. Calling this twice subtracts twice.
            Me._resValue -= CDbl(ai * uxi) + CDbl(aj * uxj)
        End Sub
        ''' <summary>
        ''' Adds this observation's redundancy and its squared standardized residual v²/σ² to the
        ''' group for its type. Stats throws for a type the collection never received.
        ''' </summary>
        Protected Sub HelperComputeLeastSquares(data As Data)
            With data.Observations.Stats(Me._type)
                .Redundancy += Me.Redundancy
                .LeastSquares += Me._resValue ^ 2 / Me._obsStd ^ 2
            End With
        End Sub

        'Base Methods
        Public Overrides Sub ApplyAprioriVariance(apriori As Double)
            ' Scales the variance by the factor: σ = sqrt(apriori·σ²), so σ 5 with factor 4
            ' becomes 10. Repeated calls compound.
            Dim a As Double = _obsStd ^ 2
            Me._obsStd = Math.Sqrt(apriori * a)
        End Sub

        'Special
        Public ReadOnly Property ObservedValue() As Double
            Get
                Return _obsValue
            End Get
        End Property
        Public ReadOnly Property ObservedSd() As Double
            Get
                ' Types outside both lists fall through the Select and return 0.
                Select Case _type
                    Case Type.Direction, Type.HorizontalAngle, Type.Azimuth, Type.ZenithAngle
                        Return _obsStd / 10000
                    Case Type.HorizontalDistance, Type.SlopeDistance, Type.Levelling, Type.TrigonometricLevelling
                        Return _obsStd / 100
                End Select
            End Get
        End Property
        Public Overridable ReadOnly Property AdjustedValue() As Double
            Get
                ' Observed minus the residual scaled back down. Unlisted types return 0.
                Select Case _type
                    Case Type.Direction, Type.HorizontalAngle, Type.Azimuth, Type.ZenithAngle
                        Return _obsValue - _resValue / 10000
                    Case Type.HorizontalDistance, Type.SlopeDistance, Type.Levelling, Type.TrigonometricLevelling
                        Return _obsValue - _resValue / 100
                End Select
            End Get
        End Property
        Public ReadOnly Property AdjustedSd() As Double
            Get
                ' Unlisted types get the unscaled square root back.
                Dim sd As Double = Math.Sqrt(_adjVariance)
                Select Case Me._type
                    Case Type.Direction, Type.HorizontalAngle, Type.Azimuth, Type.ZenithAngle
                        sd /= 10000
                    Case Type.HorizontalDistance, Type.SlopeDistance, Type.Levelling, Type.TrigonometricLevelling
                        sd /= 100
                End Select
                Return sd
            End Get
        End Property
        Public ReadOnly Property ResidualValue() As Double
            Get
                Select Case _type
                    Case Type.Direction, Type.HorizontalAngle, Type.Azimuth, Type.ZenithAngle
                        Return _resValue / 10000
                    Case Type.HorizontalDistance, Type.SlopeDistance, Type.Levelling, Type.TrigonometricLevelling
                        Return _resValue / 100
                End Select
            End Get
        End Property
        Public ReadOnly Property ResidualSd() As Double
            Get
                ' Residual variance is σ² minus the adjusted variance. Rounding can make it
                ' slightly negative, so it is clamped at 0 before the square root.
                Dim sd As Double = _obsStd ^ 2 - _adjVariance
                sd = Math.Sqrt(Math.Max(sd, 0))
                Select Case _type
                    Case Type.Direction, Type.HorizontalAngle, Type.Azimuth, Type.ZenithAngle
                        sd /= 10000
                    Case Type.HorizontalDistance, Type.SlopeDistance, Type.Levelling, Type.TrigonometricLevelling
                        sd /= 100
                End Select
                Return sd
            End Get
        End Property
        Public ReadOnly Property Redundancy() As Double
            Get
                ' Redundancy number r = 1 - σ²adj/σ²obs, floored at 0. For example, σ 10 and an
                ' adjusted variance of 36 give 0.64.
                Return Math.Max(1 - (_adjVariance / _obsStd ^ 2), 0)
            End Get
        End Property
        Public ReadOnly Property ExternalNormError(ByVal apostVariance As Double, ByVal dof As Integer) As Double
            Get
                ' Standardizes the residual by its scaled residual deviation, then returns
                ' w·sqrt((dof-1)/(dof-w²)). With w = 2 and dof = 10, this gives 2·sqrt(9/6) ≈
                ' 2.45. A zero residual variance makes w infinite, and dof below w² yields NaN.
                Dim sd As Double = Math.Sqrt(apostVariance * (_obsStd ^ 2 - _adjVariance))
                Dim w As Double = _resValue / sd
                Return w * Math.Sqrt((dof - 1) / (dof - w ^ 2))
            End Get
        End Property

        'Methods: Other
        Public ReadOnly Property BaseStation(data As Data) As Station
            Get
                ' Connected(0) is a key into data.Stations, not a normal-equation index.
                Return data.Stations(Connected(0))
            End Get
        End Property
        Public ReadOnly Property TargetStation(data As Data) As Station
            Get
                Return data.Stations(Connected(1))
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Horizontal direction measured within a numbered set at a station. Each set contributes one
    ''' orientation unknown, carried in the Nss, Nxs and uss parts of the normal equations.
    ''' </summary>
    Public Class Direction : Inherits TerrestrialObservation

        Private _dirNum As Integer
        ''' <summary>
        ''' Deflection correction from the last full geodetic linearisation. It stays 0 unless one
        ''' ran for a station with deflections.
        ''' </summary>
        Private _reduction As Double

        Public Sub New(ByVal atKey As Integer, ByVal targetKey As Integer, ByVal setNumber As Integer, _
                       ByVal value As Double, ByVal sd As Double)
            ' The standard deviation is multiplied by 10000 into working units.
            MyBase.New(atKey, targetKey, value, sd * 10000)
            _dirNum = setNumber
            ' The third slot holds the index into data.NuissanceDirectionSets. ReDim Preserve
            ' leaves it 0 until a connect method sets it.
            ReDim Preserve _conn(2)
            _type = Type.Direction
        End Sub

        'Compute and connect: This is the set to compute direction values
        Public Sub ConnectComputeDirectionSet(ByVal data As Data, dimension As Dimension)
            ' Linear search for a set with the same station key and set number. On a match, only
            ' the index is recorded and the set's Value is left as it is.
            Dim at_id As Integer = _conn(0)
            Dim ndir_id As Integer = 0
            For Each them As DirectionSet In data.NuissanceDirectionSets
                If at_id = them.AtStationKey AndAlso _dirNum = them.SetNumber Then
                    _conn(2) = ndir_id
                    Exit Sub
                End If
                ndir_id += 1
            Next
            ' With no match, the new set's index is the count before appending, so with two sets
            ' present it gets 2. Its orientation is initialised from this first direction.
            Dim thisds As New DirectionSet(at_id, _dirNum)
            Dim atcoo As Double() = data.Stations(_conn(0)).Coordinates
            Dim tgcoo As Double() = data.Stations(_conn(1)).Coordinates
            'Get the geometric simulated observation
            Dim simObs As Double
            ' For any other dimension simObs stays 0, so the orientation becomes minus the
            ' observed value.
            If dimension = Adjustment.Dimension.Geodetic2D Or _
               dimension = Adjustment.Dimension.Geodetic3D Then
                simObs = GeodeticFunctions.AzimuthEquationInLocalGeodetic(atcoo, tgcoo, data.Ellipsoid)
            ElseIf dimension = Adjustment.Dimension.Projected2D Then
                simObs = GeodeticFunctions.AzimuthEquationPlanar(atcoo, tgcoo)
            End If
            ' Radians to gons.
            simObs = simObs * (200 / Math.PI)
            'Evaluate the nuisance numerically with the pre-adjustment coordinates
            thisds.Value = simObs - _obsValue
            data.NuissanceDirectionSets.Add(thisds)
            _conn(2) = ndir_id
        End Sub
        'Only connect: Use this set to compute other things
        Public Function ConnectOnlyDirSet(ByVal data As Data) As Integer
            ' Same lookup as ConnectComputeDirectionSet, but a newly created set keeps Value 0
            ' until ComputeOnlyDirSet runs.
            Dim at_id As Integer = _conn(0)
            Dim ndir_id As Integer = 0
            For Each them As DirectionSet In data.NuissanceDirectionSets
                If at_id = them.AtStationKey AndAlso _dirNum = them.SetNumber Then
                    _conn(2) = ndir_id
                    Return ndir_id
                End If
                ndir_id += 1
            Next
            Dim thisds As New DirectionSet(at_id, _dirNum)
            data.NuissanceDirectionSets.Add(thisds)
            _conn(2) = ndir_id
            Return ndir_id
        End Function
        Public Sub ComputeOnlyDirSet(ByVal data As Data, ByVal dimension As Dimension)
            ' Overwrites the set's orientation from the current coordinates. Every direction of a
            ' set calls this, so the last one processed decides the value. _conn(2) must already
            ' be set.
            Dim atCoo As Double() = data.Stations(_conn(0)).Coordinates
            Dim tgCoo As Double() = data.Stations(_conn(1)).Coordinates
            'Get the geometric simulated observation
            Dim simObs As Double
            If dimension = Adjustment.Dimension.Geodetic2D Or _
               dimension = Adjustment.Dimension.Geodetic3D Then
                simObs = GeodeticFunctions.AzimuthEquationInLocalGeodetic(atCoo, tgCoo, data.Ellipsoid)
            ElseIf dimension = Adjustment.Dimension.Projected2D Then
                simObs = GeodeticFunctions.AzimuthEquationPlanar(atCoo, tgCoo)
            End If
            simObs = simObs * (200 / Math.PI)
            'Evaluate the nuisance numerically with the adjusted coordinates
            data.NuissanceDirectionSets(_conn(2)).Value = simObs - _obsValue
        End Sub

        'Base methods: these methods are different for each type of observation
        Private Function GeodeticLinearization(ByVal adjData As Data, Optional ByVal onlyCoeffs As Boolean = False) As Double()
            '0: Preparation
            Dim atCoo As Double() = adjData.Stations(_conn(0)).Coordinates
            Dim tgCoo As Double() = adjData.Stations(_conn(1)).Coordinates
            ' The six-entry row holds entries 0-2 for the base station and 3-5 for the target,
            ' matching GetCoefficientsAsVectors.
            Dim uij As Double = GeodeticFunctions.VerticalAngleEquationInLocalGeodetic(atCoo, tgCoo, adjData.Ellipsoid)
            Dim azij As Double = GeodeticFunctions.AzimuthEquationInLocalGeodetic(atCoo, tgCoo, adjData.Ellipsoid)
            Dim dij As Double = GeodeticFunctions.DistanceEquationInLocalGeodetic(atCoo, tgCoo, adjData.Ellipsoid)
            Dim dNorth As Double = tgCoo(1) - atCoo(1)
            Dim j1 As Double = atCoo(0)
            Dim j2 As Double = tgCoo(0)
            Dim dEast As Double = j2 - j1
            '1: Designing the terms of the primitive
            'An array with the terms of the final linearized partial row
            Dim radtosec As Double = 6366.197723675814
            Dim componentCoeffs(5) As Double
            Dim middleTerm As Double
            'latitudes of AT
            componentCoeffs(0) = (radtosec * Math.Sin(azij)) / (dij * Math.Cos(uij))
            componentCoeffs(1) = -(radtosec * Math.Cos(azij)) / (dij * Math.Cos(uij))
            componentCoeffs(2) = 0
            'longitudes of AT
            middleTerm = (Math.Cos(dEast) + Math.Sin(j2) * Math.Sin(dNorth) / Math.Tan(azij))
            componentCoeffs(3) = -componentCoeffs(0) * middleTerm
            middleTerm = (Math.Cos(dNorth) - Math.Sin(j1) * Math.Sin(dNorth) * Math.Tan(azij))
            componentCoeffs(4) = -componentCoeffs(1) * middleTerm
            middleTerm = (Math.Sin(dNorth) + Math.Tan(azij) * (Math.Sin(j1) * Math.Cos(dNorth) - Math.Cos(j1) * Math.Tan(j2)))
            componentCoeffs(5) = -componentCoeffs(1) * Math.Cos(j2) * middleTerm
            '2: Giving values to the simulated observation
            If onlyCoeffs Then
                Return componentCoeffs
            Else
                radtosec = 200 / Math.PI
                ' Misclosure in gons: observed direction minus (computed azimuth minus set
                ' orientation).
                Dim simObs As Double = _obsValue - (azij * radtosec - adjData.NuissanceDirectionSets(_conn(2)).Value)
                'Deflection of The Vertical
                Dim deflections() As Double = New Double(1) {}
                ' TryGetValue replaces the preallocated array. Stations without an entry get no
                ' correction.
                If adjData.Deflections.TryGetValue(_conn(0), deflections) Then
                    simObs += DeflectionReduction(deflections(0), deflections(1), azij, uij) / 10000
                End If
                'Reducing the difference is not ok: if simObs go over 200 gons
                If Math.Abs(simObs + 400) < Math.Abs(simObs) Then
                    simObs += 400
                ElseIf Math.Abs(simObs - 400) < Math.Abs(simObs) Then
                    simObs -= 400
                End If
                ' Stored in working units for the normal equations.
                Me._resValue = simObs * 10000
                Return componentCoeffs
            End If

        End Function
        ''' <summary>
        ''' Planar row of four entries. The target coefficients are the negated base ones because
        ''' the azimuth depends only on the coordinate differences.
        ''' </summary>
        Private Function PlanarLinearization(ByVal adjData As Data, Optional ByVal onlyCoeffs As Boolean = False) As Double()
            '0: Preparation
            Dim atCoo As Double() = adjData.Stations(_conn(0)).Coordinates
            Dim tgCoo As Double() = adjData.Stations(_conn(1)).Coordinates
            Dim dij As Double = GeodeticFunctions.DistanceEquationPlanar(atCoo, tgCoo)
            'These are differentials
            Dim dEast As Double = tgCoo(0) - atCoo(0)
            Dim dNorth As Double = tgCoo(1) - atCoo(1)
            '1: Designing the terms of the primitive
            Dim radtosec As Double = 6366.197723675814
            Dim componentCoeffs(3) As Double
            ' Both partials divide by the squared distance, so coincident stations give non-finite
            ' coefficients.
            componentCoeffs(0) = (dNorth / dij ^ 2) * radtosec
            componentCoeffs(1) = -(dEast / dij ^ 2) * radtosec
            componentCoeffs(2) = -componentCoeffs(0)
            componentCoeffs(3) = -componentCoeffs(1)
            '2: Giving values to the simulated observation
            If onlyCoeffs Then
                Return componentCoeffs
            Else
                Dim simObs As Double = GeodeticFunctions.AzimuthEquationPlanar(atCoo, tgCoo)
                simObs = simObs * (200 / Math.PI)
                ' Same misclosure as the geodetic path, but with no deflection correction.
                simObs = _obsValue - (simObs - adjData.NuissanceDirectionSets(_conn(2)).Value)
                'Reducing the difference is not ok: if simObs go over 200 gons
                If Math.Abs(simObs + 400) < Math.Abs(simObs) Then
                    simObs += 400
                ElseIf Math.Abs(simObs - 400) < Math.Abs(simObs) Then
                    simObs -= 400
                End If
                Me._resValue = simObs * 10000
                Return componentCoeffs
            End If
        End Function
        Private Function DeflectionReduction(ByVal deflecNS As Double, ByVal deflecWE As Double, _
                                             ByVal azij As Double, ByVal uij As Double) As Double
            ' The factor 400·10000/(360·3600) takes the deflection components into the working
            ' angular unit. The caller divides the result by 10000.
            Dim arcTosec As Double = 400.0R * 10000.0R / (360.0R * 3600.0R)
            ' uij is replaced by its complement π/2 - uij before the tangent.
            uij = (Math.PI / 2S) - uij
            deflecNS = deflecNS * arcTosec
            deflecWE = deflecWE * arcTosec
            ' Stored as well as returned, so AdjustedValue can add it back.
            _reduction = -(deflecNS * Math.Sin(azij) - deflecWE * Math.Cos(azij)) / Math.Tan(uij)
            Return _reduction
        End Function
        Public Overrides Function ObservationFromCoordinates(ByVal data As Data, ByVal dimension As Dimension) As Double
            Dim atCoo As Double() = data.Stations(_conn(0)).Coordinates
            Dim tgCoo As Double() = data.Stations(_conn(1)).Coordinates
            Dim dirRad As Double
            Select Case dimension
                Case Adjustment.Dimension.Geodetic2D, Adjustment.Dimension.Geodetic3D
                    dirRad = GeodeticFunctions.AzimuthEquationInLocalGeodetic(atCoo, tgCoo, data.Ellipsoid)
                Case Adjustment.Dimension.Projected2D
                    dirRad = GeodeticFunctions.AzimuthEquationPlanar(atCoo, tgCoo)
            End Select
            ' Computed direction in gons minus the set orientation. A negative result gets one 400
            ' added, so -3 becomes 397; results of 400 or more are not reduced. Dimensions outside
            ' the Select leave dirRad at 0.
            Dim dirGon As Double = (dirRad * 200 / Math.PI) - data.NuissanceDirectionSets(_conn(2)).Value
            If dirGon < 0 Then : dirGon += 400 : End If
            Return dirGon
        End Function
        Public Overrides Sub ContributeToNormalEquations(ByVal NQ As NormalEquations, ByVal data As Data, _
                                                         ByVal dimension As Dimension)
            Dim _DoF As Integer
            Dim coefValues() As Double
            Select Case dimension
                ' Vertical contributes nothing; for any dimension not listed here coefValues
                ' stays Nothing.
                Case Adjustment.Dimension.Vertical : Exit Sub
                ' The full linearisation also sets _resValue, which the helper call below reads,
                ' so it must run first.
                Case Adjustment.Dimension.Geodetic3D : _DoF = 3 : coefValues = Me.GeodeticLinearization(data)
                Case Adjustment.Dimension.Geodetic2D : _DoF = 2 : coefValues = Me.GeodeticLinearization(data)
                Case Adjustment.Dimension.Projected2D : _DoF = 2 : coefValues = Me.PlanarLinearization(data)
            End Select
            ' Inverse-variance weight, shared by the coordinate part and the orientation part.
            Dim w As Double = 1 / _obsStd ^ 2
            'Observation part
            Dim ais As Vector() = Me.GetCoefficientsAsVectors(coefValues, dimension)
            Dim ai As Vector = ais(0)
            Dim aj As Vector = ais(1)
            Me.HelperAtAndTargetToNormalEquations(_resValue, ai, aj, NQ, data, dimension)
            'Direction part: Although same observation variance, coefficients vary
            Dim ds As New Vector(0, Vector.Type.Row)
            ds.Element(0) = -1
            Dim at_id As Integer = data.Stations(_conn(0)).NormalEquationIndex
            Dim tg_id As Integer = data.Stations(_conn(1)).NormalEquationIndex
            ' DoF·(id+1) - DoF equals DoF·id, the same start index the helpers use. For id 4 in
            ' 3D, the block spans 12 to 14.
            Dim at_ini As Integer = _DoF * (at_id + 1) - _DoF
            Dim at_end As Integer = at_ini + _DoF - 1
            Dim tg_ini As Integer = _DoF * (tg_id + 1) - _DoF
            Dim tg_end As Integer = tg_ini + _DoF - 1
            Dim dsId As Integer = _conn(2)
            ' (-1)·w·(-1) on the orientation diagonal, so a set with n directions sums n weights.
            NQ.Nss(dsId) += w
            Dim m As Matrix = ai.Transpose * w * ds
            ' Cross block between the station coordinates and this orientation: aᵀ·w·(-1).
            NQ.Nxs.AddSubMatrix(m, at_ini, at_end, dsId, dsId)
            m = aj.Transpose * w * ds
            NQ.Nxs.AddSubMatrix(m, tg_ini, tg_end, dsId, dsId)
            ' Right-hand side for the orientation: (-1)·w times the misclosure.
            NQ.uss.Element(dsId) = NQ.uss.Element(dsId) - (w * _resValue)
        End Sub
        Public Overrides Sub ComputeMyStatistics(ByVal NQ As NormalEquations, ByVal data As Data, _
                                                 dimension As Dimension)
            '0: Get the coefficients
            Dim _DoF As Integer
            Dim coefValues() As Double
            Select Case dimension
                Case Adjustment.Dimension.Vertical : Exit Sub
                ' Coefficients only, so _resValue keeps the misclosure from
                ' ContributeToNormalEquations for the helper to correct.
                Case Adjustment.Dimension.Geodetic3D : _DoF = 3 : coefValues = Me.GeodeticLinearization(data, True)
                Case Adjustment.Dimension.Geodetic2D : _DoF = 2 : coefValues = Me.GeodeticLinearization(data, True)
                Case Adjustment.Dimension.Projected2D : _DoF = 2 : coefValues = Me.PlanarLinearization(data, True)
            End Select
            'Get the ids of the stations
            Dim at_id As Integer = data.Stations(_conn(0)).NormalEquationIndex
            Dim tg_id As Integer = data.Stations(_conn(1)).NormalEquationIndex
            Dim at_ini As Integer = _DoF * (at_id + 1) - _DoF
            Dim at_end As Integer = at_ini + _DoF - 1
            Dim tg_ini As Integer = _DoF * (tg_id + 1) - _DoF
            Dim tg_end As Integer = tg_ini + _DoF - 1
            Dim dir_id As Integer = _conn(2)
            'Observation part
            Dim ais As Vector() = Me.GetCoefficientsAsVectors(coefValues, dimension)
            Dim ai As Vector = ais(0)
            Dim aj As Vector = ais(1)
            ' The helper assigns _adjVariance from the coordinate blocks, so the orientation terms
            ' are added after it.
            Me.HelperObservationStatistics(ai, aj, NQ, data, dimension)
            ' Orientation variance term, the coefficient squared times Nss.
            Me._adjVariance += NQ.Nss(dir_id) 'Add NW_ss
            'Direction part
            Dim niai As Matrix = NQ.Nxs.GetSubMatrix(at_ini, at_end, dir_id, dir_id)
            Dim niaj As Matrix = NQ.Nxs.GetSubMatrix(tg_ini, tg_end, dir_id, dir_id)
            ' Coordinate-orientation cross terms, doubled for both off-diagonal blocks.
            Me._adjVariance += 2 * (ai * niai + aj * niaj).Element(0)
            ' Orientation share of the residual correction, taken from uss.
            Me._resValue += NQ.uss.Element(dir_id)
            ' Statistics are accumulated last, once the variance and residual are complete.
            Me.HelperComputeLeastSquares(data)
        End Sub

        'Special Properties
        Public ReadOnly Property DirectionSetNumber() As Integer
            Get
                Return _dirNum
            End Get
        End Property
        Public ReadOnly Property DirectionSet(ByVal data As Data) As DirectionSet
            Get
                ' Resolves the set through Connected(2), which points at set 0 before any connect
                ' call.
                Return data.NuissanceDirectionSets(Me.Connected(2))
            End Get
        End Property

        'Methods Overriden
        Public Overrides ReadOnly Property AdjustedValue As Double
            Get
                ' Adds the deflection reduction back in the public unit. It is 0 for planar or
                ' uncorrected directions.
                Return MyBase.AdjustedValue + _reduction / 10000
            End Get
        End Property

    End Class

End Namespace
