' Turns one coordinate of one station into an observation for the least-squares adjustment, so
' that a station can be held fixed or weighted by its own standard deviation. The constructor
' stores the station key and the component in _conn and reads the station's current coordinate as
' the observed value. ContributeToNormalEquations then adds a diagonal weight and a weighted
' misclosure at the station's slot in NQ. ComputeMyStatistics must run after the solve, and it
' reads the adjusted variance and the correction back from that same slot. The reporting
' properties then take the stored, scaled values back out.
Imports MatLibO
Namespace Adjustment
Public Class CoordinateObservation
    Inherits Observation

    'Type
    Public Enum Component
        Northing = 0
        Easting = 1
        Latitude = 2
        Longitude = 3
        Height = 4
    End Enum

    'Member variables
    Private _obsValue As Double             'Observed value
    ''' <summary>
    ''' Source of the weight 1/_obsSd^2, which is used in both the normal equations and the
    ''' least-squares sum.
    ''' </summary>
    Private _obsSd As Double                'Observation StDev
    ''' <summary>
    ''' Holds the misclosure after ContributeToNormalEquations. It is scaled by 100, and also by _dm
    ''' in geodetic runs. ComputeMyStatistics turns it into the residual by subtracting the solved
    ''' correction.
    ''' </summary>
    Private _resValue As Double         'Residual value
    ''' <summary>
    ''' Diagonal element of Nxx, read in ComputeMyStatistics. It is compared with _obsSd^2 for
    ''' redundancy, residual SD and the outlier test.
    ''' </summary>
    Private _adjVariance As Double         'Adjusted variance
    ''' <summary>
    ''' Scale from the geodetic coordinate to the local frame for this component. It stays 1 unless
    ''' the run is geodetic, and ResidualValue divides it back out for latitude and longitude.
    ''' </summary>
    Private _dm As Double

    ''' <summary>
    ''' _conn(1) must hold the component before GetCoordinateIndex is called. The observed value is
    ''' a Double copy of the coordinate at construction time, so later updates to the station do not
    ''' alter it.
    ''' </summary>
    Public Sub New(ByVal atStationKey As Int32, ByVal coordType As Component, ByVal data As Data, ByVal fix As Boolean)
        ReDim _conn(1)
        _conn(0) = atStationKey
        _conn(1) = coordType
        Dim coordIndex As Int32 = GetCoordinateIndex()
        Dim theStation As Station = (data.Stations(atStationKey))

        _obsValue = theStation.Coordinates(coordIndex)
        If fix Then
            ' A fixed coordinate gets a tiny standard deviation, which means a weight of
            ' 1/0.0001^2 = 1e8. This pins the coordinate in the solution while its unknown stays
            ' in the system.
            _obsSd = 0.0001
        Else
            _obsSd = theStation.StandardDeviations(coordIndex)
        End If
        _dm = 1
    End Sub

    ''' <summary>
    ''' Maps the stored component to the index used for both Coordinates and the station's block in
    ''' the normal equations. Northing and Latitude give 0, Easting and Longitude give 1, and any
    ''' other value, such as Height, gives 2.
    ''' </summary>
    Public Function GetCoordinateIndex() As Int32
        With CType(_conn(1), Component)
            If .Equals(Component.Northing) Or .Equals(Component.Latitude) Then
                Return 0
            ElseIf .Equals(Component.Easting) Or .Equals(Component.Longitude) Then
                Return 1
            Else
                Return 2
            End If
        End With
    End Function

    Public Overrides Sub ContributeToNormalEquations(ByVal NQ As NormalEquations, ByVal data As Data, ByVal dimensions As Dimension)

        'Get relevant station info
        Dim theStation As Station = AtStation(data)
        Dim coordIndex As Int32 = GetCoordinateIndex()
        Dim index As Int32

        'Station index in the normal equation
        Select Case dimensions
            Case Dimension.Geodetic3D
                ' Each station owns a block of 3 unknowns in 3D and 2 in 2D. For example,
                ' NormalEquationIndex 4 with Easting gives 3*4+1 = 13 in Geodetic3D and 2*4+1 = 9
                ' in 2D.
                index = 3 * theStation.NormalEquationIndex
            Case Dimension.Geodetic2D, Dimension.Projected2D
                index = 2 * theStation.NormalEquationIndex
            Case Else
                ' Other dimensions are rejected here, whereas ComputeMyStatistics just returns for
                ' them.
                Throw New Exception("Coordinate observation not Valid")
        End Select
        index += coordIndex

        'Add weight to NQ
        Dim p As Double = 1 / (_obsSd ^ 2)
        ' Only the diagonal is touched, because the observation involves a single unknown with
        ' coefficient 1.
        NQ.Nxx.Element(index, index) += p

        'Observed value NQ
        _resValue = _obsValue - theStation.Coordinates(coordIndex)

        'Station was iterated in geodetic geometry
        If dimensions = Dimension.Geodetic2D Or dimensions = Dimension.Geodetic3D Then
            ' In geodetic runs the misclosure is in geodetic units. It is multiplied by the
            ' diagonal of the geodetic-to-local differential matrix, evaluated at Coordinates(0)
            ' and Coordinates(2), before weighting. _dm is kept so that ResidualValue can undo
            ' this.
            _dm = GeodeticFunctions.DifferentialMatrixGeodetic2Local( _
            theStation.Coordinates(0), theStation.Coordinates(2), _
            data.Ellipsoid _
            ).Element(coordIndex, coordIndex)
            _resValue *= _dm
        End If
        '- Residual in CM
        _resValue *= 100
        'ADd to uxx
        NQ.uxx.Element(index) += p * _resValue

    End Sub

    ''' <summary>
    ''' Reads Nxx(index,index) as the adjusted variance and uxx(index) as the correction, so NQ must
    ''' already hold the solved system. The slot index is computed as in
    ''' ContributeToNormalEquations.
    ''' </summary>
    Public Overrides Sub ComputeMyStatistics(ByVal NQ As NormalEquations, ByVal data As Data, ByVal dimensions As Dimension)
        'Get relevant station info
        Dim theStation As Station = AtStation(data)
        Dim coordIndex As Int32 = GetCoordinateIndex()
        Dim index As Int32
        Select Case dimensions
            Case Dimension.Geodetic3D
                index = 3 * theStation.NormalEquationIndex + coordIndex
            Case Dimension.Geodetic2D, Dimension.Projected2D
                index = 2 * theStation.NormalEquationIndex + coordIndex
            Case Else
                ' Unsupported dimensions leave _adjVariance, _resValue and the statistics
                ' untouched.
                Return
        End Select

        'Adjusted variance
        _adjVariance = NQ.Nxx.Element(index, index)

        ' Residual vector for this observation
        _resValue -= NQ.uxx.Element(index)

        'Statistics
        data.Observations.Stats(_type).Redundancy += Redundancy
        ' Redundancy, added just above, already uses the _adjVariance set in this call.
        data.Observations.Stats(_type).LeastSquares += (_resValue ^ 2) / (_obsSd ^ 2)

    End Sub

    ''' <summary>
    ''' Rebuilt from the adjusted value plus the residual rather than from _obsValue, so it is in
    ''' the same coordinate system as AdjustedValue for the given process.
    ''' </summary>
    Default Public ReadOnly Property ObservedValue(ByVal proc As AdjustmentProcess) As Double
        Get
            Return AdjustedValue(proc) + ResidualValue(proc)
        End Get
    End Property

    Public ReadOnly Property ObservedSd() As Double
        Get
            Return _obsSd / 100
        End Get
    End Property

    Public ReadOnly Property AdjustedValue(ByVal proc As AdjustmentProcess) As Double
        Get
            Dim val() As Double
            val = AtStation(proc.ProcessData).Coordinates

            ' When the requested component belongs to the other coordinate system than the run,
            ' the adjusted coordinates are converted. Geodetic runs project them with
            ' DirectFunction, projected runs bring them back with ReverseFunction, and otherwise
            ' the coordinate is read as stored.
            If (proc.Dimension = Dimension.Geodetic3D Or proc.Dimension = Dimension.Geodetic2D) AndAlso _
            (CoordType = Component.Easting Or CoordType = Component.Northing) Then
                'Direct
                Dim val2() As Double = proc.ProcessData.ProjectionFormula.DirectFunction(val(0), val(1))
                ' Picks element 0 or 1 of the converted pair, since only Northing or Easting reach
                ' this branch.
                Return val2(GetCoordinateIndex())
            ElseIf (proc.Dimension = Dimension.Projected2D AndAlso (CoordType = Component.Latitude Or CoordType = Component.Longitude)) Then
                'Reverse
                Dim val2() As Double = proc.ProcessData.ProjectionFormula.ReverseFunction(val(0), val(1))
                Return val2(GetCoordinateIndex())
            Else
                'Standard
                Return val(GetCoordinateIndex())
            End If
        End Get
    End Property

    Public ReadOnly Property AdjustedSd() As Double
        Get
            Return Math.Sqrt(_adjVariance) / 100
        End Get
    End Property

    Public ReadOnly Property ResidualValue(ByVal proc As AdjustmentProcess) As Double
        Get
            If (proc.Dimension = Dimension.Geodetic3D Or proc.Dimension = Dimension.Geodetic2D) AndAlso _
            (CoordType = Component.Latitude Or CoordType = Component.Longitude) Then
                ' In geodetic runs latitude and longitude residuals were multiplied by _dm, so
                ' that factor is divided out before removing the factor 100.
                Return _resValue / _dm / 100
            Else
                Return _resValue / 100
            End If

        End Get
    End Property

    Public ReadOnly Property ResidualSd() As Double
        Get
            Dim var As Double = (_obsSd ^ 2) - _adjVariance
            ' Residual variance is the observed variance minus the adjusted variance. It is
            ' clamped at zero so that rounding cannot feed a negative value to Sqrt.
            Return Math.Sqrt(Math.Max(var, 0)) / 100
        End Get
    End Property

    Public ReadOnly Property Redundancy() As Double
        Get
            ' Redundancy number of this observation. For example, _obsSd 2 and _adjVariance 1 give
            ' 1 - 1/4 = 0.75, and a result below zero is reported as 0.
            Return Math.Max(1 - (_adjVariance / (_obsSd ^ 2)), 0)
        End Get
    End Property

    Public ReadOnly Property ExternalNormError(ByVal apostVariance As Double, ByVal dof As Int32) As Double
        Get
            ' Residual standard deviation scaled by the a-posteriori variance, used to normalise
            ' the residual.
            Dim nablaval As Double = Math.Sqrt(apostVariance * ((_obsSd ^ 2) - _adjVariance))
            'T-Student test
            Dim u As Double = _resValue / nablaval
            ' Converts the normalised residual u into a Student-type statistic. For example, u = 2
            ' and dof = 10 give 2*Sqrt(9/6) ≈ 2.449.
            Return u * Math.Sqrt((dof - 1) / (dof - u ^ 2))
        End Get
    End Property

    Public ReadOnly Property AtStation(ByVal data As Data) As Station
        Get
            Return data.Stations(_conn(0))
        End Get
    End Property

    Public ReadOnly Property CoordType() As Component
        Get
            Return CType(_conn(1), Component)
        End Get
    End Property
    ''' <summary>
    ''' Coordinate observations keep their own standard deviation unchanged by the a-priori
    ''' variance.
    ''' </summary>
    Public Overrides Sub ApplyAprioriVariance(ByVal apriori As Double)
        'do nothing!
    End Sub
End Class
End Namespace
