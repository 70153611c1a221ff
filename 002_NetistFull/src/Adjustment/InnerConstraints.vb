Imports MatLibO
Namespace Adjustment


''' <summary>
''' A non-datum specific inner constraint
''' </summary>
''' <remarks>IMPORTANT: The inner constraints are observation specific, therefore when more third level observations are implemented further changes will have to be made to the the inner constraint matrices (i.e Newly implemented GPS will have to loop for each baseline)</remarks>
Public Class InnerConstraints : Inherits NetworkConstraints
#Region "Properties"
    ''' <summary>
    ''' Each flag set adds one constraint row. Count counts them, and the order translations N/E/U,
    ''' rotations N/E/U, scale fixes their row order everywhere.
    ''' </summary>
    Private _TranslationNorth As Boolean
    Private _TranslationEast As Boolean
    Private _TranslationUp As Boolean
    Private _RotationNorth As Boolean
    Private _RotationEast As Boolean
    Private _RotationUp As Boolean
    Private _Scale As Boolean

    Public Property TranslationNorth As Boolean
        Get
            Return _TranslationNorth
        End Get
        Set(value As Boolean)
            _TranslationNorth = value
        End Set
    End Property

    Public Property TranslationEast As Boolean
        Get
            Return _TranslationEast
        End Get
        Set(value As Boolean)
            _TranslationEast = value
        End Set
    End Property

    Public Property TranslationUp As Boolean
        Get
            Return _TranslationUp
        End Get
        Set(value As Boolean)
            _TranslationUp = value
        End Set
    End Property

    Public Property RotationNorth As Boolean
        Get
            Return _RotationNorth
        End Get
        Set(value As Boolean)
            _RotationNorth = value
        End Set
    End Property

    Public Property RotationEast As Boolean
        Get
            Return _RotationEast
        End Get
        Set(value As Boolean)
            _RotationEast = value
        End Set
    End Property
    ''' <summary>
    '''  Applies a rotation constraint about the z|u axis
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property RotationUp As Boolean
        Get
            Return _RotationUp
        End Get
        Set(value As Boolean)
            _RotationUp = value
        End Set
    End Property

    Public Property Scale As Boolean
        Get
            Return _Scale
        End Get
        Set(value As Boolean)
            _Scale = value
        End Set
    End Property

#End Region

    '''<summary>
    '''  Makes a new instance of the inner constraints
    ''' </summary>
    ''' <param name="proc">The adjustment process</param>
    ''' <remarks></remarks>
    Sub New(proc As AdjustmentProcess)
        ' Ellipsoid and dimension are taken once here; assigning new ones on proc afterwards does
        ' not reach this object.
        _ell = proc.ProcessData.Ellipsoid
        _dim = proc.Dimension
    End Sub
#Region "Network Center"
    Private _netCenter As Double()
    Private _ell As Ellipsoid: Private _dim As Dimension
    Public ReadOnly Property NetCenter As Double()
        Get
            Return _netCenter
        End Get
    End Property
    ''' <summary>
    '''  Gets the network center
    ''' </summary>
    ''' <param name="stations">The stations</param>
    ''' <remarks></remarks>
    Protected Sub GetNetworkCenter(stations As ICollection(Of Station))
        ' Geodetic stations are averaged in geocentric cartesian coordinates, so the center is a
        ' mean 3D position, not a point on the ellipsoid. For other dimensions _netCenter is left
        ' as it was. With no stations the 3D mean is 0/0, i.e. NaN, and the 2D Average throws.
        If _dim = Dimension.Geodetic2D Or _dim = Dimension.Geodetic3D Then
            _netCenter = {0, 0, 0}
            For Each stat As Station In stations
                Dim coord As Double() = stat.Coordinates
                Dim geoc As Double() = GeodeticFunctions.GeodeticToGeocentric(coord(0), coord(1), coord(2), _ell)
                For j As Integer = 0 To 2
                    _netCenter(j) += geoc(j)
                Next
            Next
            For j As Integer = 0 To 2
                _netCenter(j) /= stations.Count
            Next
        ElseIf _dim = Dimension.Projected2D Then
            _netCenter = {stations.Average(Function(s) s.Coordinates(0)), stations.Average(Function(s) s.Coordinates(1))}
        End If
    End Sub
    ''' <summary>
    ''' Firstly reduces the station with respect to the center of net
    '''  Geodetic 3D : It converts all stations to geocentric cartesian before reducing
    '''  Projected2D: Reduces the easting and northing coordinates
    ''' </summary>
    ''' <param name="s">The station</param>
    ''' <returns>The reduced coordinates</returns>
    ''' <remarks>The Dimension must be either ProJected2D or Geodetic3D</remarks>
    Public Function ReduceStationCoordinates(s As Station) As Double()
        ' _netCenter is read here, so GetNetworkCenter must run first. Geodetic2D gets a center
        ' there but is still rejected here.
        Dim coords As Double() = s.Coordinates
        Dim reducedCoords() As Double
        If _dim = Dimension.Geodetic3D Then
            reducedCoords = GeodeticFunctions.GeodeticToGeocentric(coords(0), coords(1), coords(2), _ell)
            reducedCoords(0) -= _netCenter(0)
            reducedCoords(1) -= _netCenter(1)
            reducedCoords(2) -= _netCenter(2)
        ElseIf _dim = Dimension.Projected2D Then
            reducedCoords = {coords(0), coords(1)}
            reducedCoords(0) -= _netCenter(0)
            reducedCoords(1) -= _netCenter(1)
        Else
            Throw New ArgumentException("geodetic 2d and Levelling not yet done")
        End If
        Return reducedCoords
    End Function
#End Region
#Region "Apply To NEQ"
    Private weightMat As Matrix
    ''' <summary>
    ''' Shared and writable, so a change affects every instance. It is both the hard-constraint
    ''' weight and, as 1/FIX_WGHT, the default variance in ApplyWeightedConstraints.
    ''' </summary>
    Protected Shared FIX_WGHT As Double = 1000000
    Protected Sub ApplyConstraintsIn3DGeodetic(nqs As NormalEquations, stations As ICollection(Of Station))
        'Get a rotation instance
        Dim rotateGeodeticCartToGeodeticLocal As Matrix
        ' The rotation is taken at the geodetic position of the geocentric center, so all
        ' stations' constraints share that one local frame.
        Dim geodeticCoords As Double() = GeodeticFunctions.GeocentricToGeodetic(_netCenter(0), _netCenter(1), _netCenter(2), _ell)
        rotateGeodeticCartToGeodeticLocal = GeodeticFunctions.DifferentialMatrixCartesian2Local(geodeticCoords(0), geodeticCoords(1), _ell)
        Dim surde As Double = FIX_WGHT
        ' The translation weight is spread over the stations; for example, 10 stations give 1e6 /
        ' 10 = 1e5.
        Dim surdt As Double = surde / stations.Count
        'Compute the rotation weight matrix
        Dim surdr As New Matrix(2, 2)
        Dim sumXYZ2 As Double
        For Each stat As Station In stations
            'Reduce Coordinates and Rotate them to local coordinates (Since we are making rotations near the north pole)
            Dim redCoords As Vector = rotateGeodeticCartToGeodeticLocal * (New Vector(ReduceStationCoordinates(stat), Vector.Type.Column))
            Dim x As Double = redCoords.Element(0)
            Dim y As Double = redCoords.Element(1)
            Dim z As Double = redCoords.Element(2)
            ' Accumulates sum(|r|^2 I - r r^T) over the reduced local coordinates. Only the upper
            ' triangle is summed; it is mirrored after the loop.
            With surdr
                .Element(0, 0) += z ^ 2 + y ^ 2
                .Element(0, 1) -= y * x
                .Element(0, 2) -= z * x
                .Element(1, 1) += z ^ 2 + x ^ 2
                .Element(1, 2) -= z * y
                .Element(2, 2) += x ^ 2 + y ^ 2
            End With
            sumXYZ2 += x ^ 2 + y ^ 2 + z ^ 2
        Next
        surdr.Element(1, 0) = surdr.Element(0, 1)
        surdr.Element(2, 0) = surdr.Element(0, 2)
        surdr.Element(2, 1) = surdr.Element(1, 2)
        ' The scale weight is FIX_WGHT over the summed squared distances; for example, two
        ' stations 100 m from the center give 1e6 / 20000 = 50. If every station sits on the
        ' center the sum is 0, and the division gives Infinity instead of throwing.
        sumXYZ2 = surde / sumXYZ2
        Dim strx As Matrix
        ''''''Invert
        Dim mat = New Double()() {New Double() {0}} 'RotOnly
        If RotationNorth Then
            mat(0)(0) = surdr.Element(0, 0)
        End If
        If RotationEast Then
            If RotationNorth Then
                mat = New Double()() _
                      {New Double() {surdr.Element(0, 0), surdr.Element(0, 1)}, _
                       New Double() {surdr.Element(1, 0), surdr.Element(1, 1)}}
            Else
                mat(0)(0) = surdr.Element(1, 1)
            End If
        End If
        If RotationUp Then
            If RotationNorth And Not RotationEast Then
                mat = New Double()() _
                  {New Double() {surdr.Element(0, 0), surdr.Element(0, 2)}, _
                   New Double() {surdr.Element(2, 0), surdr.Element(2, 2)}}
            ElseIf RotationEast And Not RotationNorth Then
                mat = New Double()() _
                 {New Double() {surdr.Element(1, 1), surdr.Element(1, 2)}, _
                  New Double() {surdr.Element(2, 1), surdr.Element(2, 2)}}
            ElseIf RotationNorth And RotationEast Then
                mat = surdr.Data
            Else
                mat(0)(0) = surdr.Element(2, 2)
            End If
        End If
        If Me.HasRotations Then
            Try
                ' The rotation weight is FIX_WGHT times the inverse of that submatrix, found by
                ' Cholesky decomposition with tolerance 1e-10.
                strx = (New Matrix(mat)).CholeskyDecomposition(0.0000000001).Inverse * surde
            Catch ex As MatrixInverseException
                ' On a failed inversion, -1 overwrites Nxx(0,0) and no constraints are added. That
                ' entry is this method's only failure signal.
                nqs.Nxx.Element(0, 0) = -1
                Return
            End Try
        End If
        Dim subMatTrans As Matrix = Nothing
        Dim subMatRot As Matrix = Nothing
        Dim subMatScal As Vector = Nothing
        'First Loop
        For iStat As Integer = 0 To stations.Count - 1
            ' For each pair with jStat <= iStat, the block C_i^T W C_j is added at the rows of
            ' station i and the columns of station j. Blocks with jStat > iStat are never written,
            ' and C_j is rebuilt for every pair.
            Dim Cnst = New InnerConstraintMatrix(Me, stations(iStat), rotateGeodeticCartToGeodeticLocal)
            'Get the Submatrices
            If Me.HasTranslations Then
                subMatTrans = (Cnst.TranslationSubMatrix.Transpose * surdt)
            End If
            If Me.HasRotations Then
                subMatRot = (Cnst.RotationSubMatrix.Transpose * strx)
            End If
            If Me.HasScale Then
                subMatScal = (Cnst.ScaleMatrix.Transpose * sumXYZ2)
            End If
            Dim NeqIndex As Integer = stations(iStat).NormalEquationIndex
            For jStat As Integer = 0 To iStat
                Dim Cnstj = New InnerConstraintMatrix(Me, stations(jStat), rotateGeodeticCartToGeodeticLocal)
                'We have to apply an ICm for every submatrix 
                'Say we have a station A and we are applying a constriant to a different statin (say B)
                'we can treat this ICM as the entire Desing matrix(entire row)
                'This same logic will be applied to NEQ
                Dim NeqIndex2 As Integer = stations(jStat).NormalEquationIndex
                ' A zeroed 3x3 accumulator, rebuilt for each station pair.
                Dim princ = New Matrix(2, 2)
                If Me.HasTranslations Then
                    princ += (subMatTrans * Cnstj.TranslationSubMatrix)
                End If
                If Me.HasRotations Then
                    princ += (subMatRot * Cnstj.RotationSubMatrix)
                End If
                If Me.HasScale Then
                    princ += CType(subMatScal * Cnstj.ScaleMatrix, Matrix)
                End If
                ' Indices are inclusive; each station owns 3 consecutive unknowns starting at 3 *
                ' NormalEquationIndex.
                nqs.Nxx.AddSubMatrix(princ, 3 * NeqIndex, 3 * NeqIndex + 2, 3 * NeqIndex2, 3 * NeqIndex2 + 2)
            Next
        Next
    End Sub

    Protected Sub ApplyConstraintsIn2DProjected(nqs As NormalEquations, stations As ICollection(Of Station))
        'surde/stationsCount
        Dim surde As Double = FIX_WGHT
        ' For example, 4 stations give 1e6 / 4 = 2.5e5.
        Dim surdt As Double = surde / stations.Count
        'Compute the translation related sum
        'Compute the rotation(scale) weight
        Dim surdr As Double
        Dim surds As Double
        Dim sumXY2 As Double
        For Each stat As Station In stations
            Dim redCoords As New Vector(ReduceStationCoordinates(stat), Vector.Type.Column)
            Dim x As Double = redCoords.Element(0)
            Dim y As Double = redCoords.Element(1)
            sumXY2 += x ^ 2 + y ^ 2
        Next
        ' Rotation and scale share one weight, FIX_WGHT over the summed squared distances. Four
        ' stations each 100 m from the center give 1e6 / 40000 = 25. With one station, or all
        ' stations on the center, the sum is 0 and this becomes Infinity.
        surdr = surde / sumXY2
        surds = surdr


        Dim subMatTrans As Matrix = Nothing
        Dim subMatRot As Matrix = Nothing
        Dim subMatScal As Vector = Nothing
        'First Loop
        For iStat As Integer = 0 To stations.Count - 1
            ' Same pairing as in 3D, but with 2x2 blocks starting at 2 * NormalEquationIndex.
            Dim Cnst = New InnerConstraintMatrix(Me, stations(iStat))
            'Get the Submatrices
            If Me.HasTranslations Then
                subMatTrans = (Cnst.TranslationSubMatrix.Transpose * surdt)
            End If
            If Me.HasRotations Then
                subMatRot = (Cnst.RotationSubMatrix.Transpose * surdr)
            End If
            If Me.HasScale Then
                subMatScal = (Cnst.ScaleMatrix.Transpose * surds)
            End If
            Dim NeqIndex As Integer = stations(iStat).NormalEquationIndex
            'We are doing this rotational matrix Cns at a time( this can be done by getintg a whole constarint matrix of all the contraint submartices for both rots and trans)
            For jStat As Integer = 0 To iStat
                Dim Cnstj = New InnerConstraintMatrix(Me, stations(jStat))
                'We have to apply an ICm for every submatrix 
                'Say we have a station A and we are applying a constriant to a different statin (say B)
                'we can treat this ICM as the entire Desing matrix(entire row)
                'This same logic will be applied to NEQ
                Dim NeqIndex2 As Integer = stations(jStat).NormalEquationIndex
                ' This is 2x2 under the upper-bound convention.
                Dim princ As New Matrix(1, 1)
                If Me.HasTranslations Then
                    princ += subMatTrans * Cnstj.TranslationSubMatrix
                End If
                If Me.HasRotations Then
                    princ += (subMatRot * Cnstj.RotationSubMatrix)
                End If
                If Me.HasScale Then
                    princ += CType(subMatScal * Cnstj.ScaleMatrix, Matrix)
                End If
                nqs.Nxx.AddSubMatrix(princ, 2 * NeqIndex, 2 * NeqIndex + 1, 2 * NeqIndex2, 2 * NeqIndex2 + 1)
            Next
        Next
    End Sub
    ''' <summary>
    '''  Apply weighted Constraints (If specified by the users)
    ''' </summary>
    ''' <param name="nqs">the NEQ </param>
    ''' <param name="stations">The stations</param>
    ''' <remarks>Instead of applying weights for each transformation parameter set, we apply weights for each station </remarks>
    Protected Sub ApplyWeightedConstraints(nqs As NormalEquations, stations As ICollection(Of Station))
        Dim obsPerStation As Integer
        Dim Reduced(stations.Count - 1) As Vector
        Dim RotMat As Matrix
        'First get reduced,Rotated coordinates
        If _dim = Dimension.Geodetic3D Then '3D geodetc
            obsPerStation = 3
            Dim geodeticCoords As Double() = GeodeticFunctions.GeocentricToGeodetic(_netCenter(0), _netCenter(1), _netCenter(2), _ell)
            RotMat = GeodeticFunctions.DifferentialMatrixCartesian2Local(geodeticCoords(0), geodeticCoords(1), _ell)
        ElseIf _dim = Dimension.Projected2D Then '2D projected
            obsPerStation = 2
            RotMat = New Matrix(2, 2)
            RotMat.Element(0, 0) = 1
            RotMat.Element(1, 1) = 1
        Else
            Throw New Exception("Not all dimensions yet done!")
        End If
        '2. Allocate Momory fro the weight matrix
        Dim varianceFactor As Integer = Count
        ' weightMat is Count x Count. In 2D, Contruct returns fewer rows than Count if
        ' TranslationUp, RotationNorth or RotationEast is set, so those must be off for the sizes
        ' to agree.
        weightMat = New Matrix(varianceFactor - 1, varianceFactor - 1)
        '3. First Loop
        For iStat As Integer = 0 To stations.Count - 1
            Dim stat As Station = stations(iStat)
            Dim cov As New Matrix(obsPerStation - 1, obsPerStation - 1)
            'Reduce coordinates
            Reduced(iStat) = RotMat * New Vector(ReduceStationCoordinates(stat), Vector.Type.Column)
            'Contruct ICM for iStat
            Dim CnstMat As Matrix = InnerConstraintMatrix.Contruct(Me, Reduced(iStat))
            'We need o contruct a 9-5X9-5 partial var-covar matrix for Control Stations Only
            For i As Integer = 0 To obsPerStation - 1
                ' Stations with a-priori SDs contribute their squares, e.g. 0.01 gives 1e-4; all
                ' others get 1/FIX_WGHT = 1e-6. Only the diagonal is set, so components are
                ' uncorrelated.
                cov.Element(i, i) = If(stat.StationState = Station.State.ControlWithAprioriSd, Math.Pow(stat.StandardDeviations(i), 2), 1 / FIX_WGHT)
            Next
            ' Sums C Σ C^T over all stations, the covariance propagated into the transformation
            ' parameters.
            weightMat.AddSame(CnstMat * cov * CnstMat.Transpose())
        Next
        ' Inverted in place. From here weightMat holds the parameter weight kept for
        ' GetStationsDatumNoise and reported by HasDatumNoise.
        Chol.DecomposeIP(weightMat, 0.0000000001).InverseIP(False)
        For iStat As Integer = 0 To stations.Count - 1
            Dim station As Station = stations(iStat)
            Dim NeqIndex As Integer = station.NormalEquationIndex
            Dim CnstMatTrans As Matrix = InnerConstraintMatrix.Contruct(Me, Reduced(iStat)).Transpose * weightMat
            ' Same lower-block pattern as the unweighted methods, with a block size of
            ' obsPerStation.
            For jStat As Integer = 0 To iStat
                Dim station2 As Station = stations(jStat)
                Dim NeqIndex2 As Integer = station2.NormalEquationIndex
                Dim CnstMat As Matrix = InnerConstraintMatrix.Contruct(Me, Reduced(jStat))
                Dim Prod As Matrix = CnstMatTrans * CnstMat
                nqs.Nxx.AddSubMatrix(Prod, obsPerStation * NeqIndex, obsPerStation * NeqIndex + obsPerStation - 1, obsPerStation * NeqIndex2, obsPerStation * NeqIndex2 + obsPerStation - 1)
            Next
        Next
    End Sub
    ''' <summary>
    ''' Needs _netCenter from GetNetworkCenter and weightMat from ApplyWeightedConstraints. Noise is
    ''' stored for every station in data but summed only over the constrained stations.
    ''' </summary>
    Protected Sub GetStationsDatumNoise(nqs As NormalEquations, data As Data, constained As ICollection(Of Station), scaler As Double)
        Dim obsPerStation As Integer
        Dim Reduced(constained.Count - 1) As Vector
        Dim RotMat As Matrix
        Dim geodeticCoords() As Double
        'First get reduced,Rotated coordinates
        If _dim = Dimension.Geodetic3D Then '3D geodetic
            obsPerStation = 3
            geodeticCoords = GeodeticFunctions.GeocentricToGeodetic(_netCenter(0), _netCenter(1), _netCenter(2), _ell)
            RotMat = GeodeticFunctions.DifferentialMatrixCartesian2Local(geodeticCoords(0), geodeticCoords(1), _ell)
        ElseIf _dim = Dimension.Projected2D Then '2D projected
            obsPerStation = 2
            RotMat = New Matrix(2, 2)
            RotMat.Element(0, 0) = 1
            RotMat.Element(1, 1) = 1
        Else
            Throw New Exception("Not all dimensions yet done!")
        End If
        For iConStat As Integer = 0 To constained.Count - 1
            Dim conStat = constained(iConStat)
            Reduced(iConStat) = RotMat * New Vector(ReduceStationCoordinates(conStat), Vector.Type.Column)
        Next
        Dim varianceFactor As Integer = Count
        Dim Nxx = nqs.Nxx
        For Each stat As Station In data.Stations.Values
            Dim station As Integer = stat.NormalEquationIndex
            ' Count x obsPerStation under the upper-bound convention.
            Dim dnDelx = New Matrix(varianceFactor - 1, obsPerStation - 1)
            'Sum of all Constraint matrices
            'dxj/dn of each constrined station
            For iConStat As Integer = 0 To constained.Count - 1
                Dim conStat = constained(iConStat)
                Dim stat2 = conStat.NormalEquationIndex
                ' Reads the Nxx block at the rows of the constrained station and the columns of
                ' the current station, mapped through that station's constraint rows.
                Dim CnstMat = InnerConstraintMatrix.Contruct(Me, Reduced(iConStat)) * (Nxx.GetSubMatrix(obsPerStation * stat2, obsPerStation * stat2 + obsPerStation - 1, obsPerStation * station, obsPerStation * station + obsPerStation - 1))
                dnDelx.AddSame(CnstMat)
            Next
            ' Each diagonal element times scaler is a variance; for example, 4e-6 with scaler 1
            ' gives an SD of 0.002.
            Dim VCdxj = dnDelx.Transpose() * weightMat * dnDelx
            Dim sd(obsPerStation - 1) As Double
            For iDim As Integer = 0 To obsPerStation - 1
                sd(iDim) = Math.Sqrt(VCdxj.Element(iDim, iDim) * scaler)
            Next
            stat.StoreDatumNoiseSd(sd)
        Next
    End Sub
#End Region
    ''' <summary>
    ''' The center is recomputed from all stations on every call, before any reduction. Every
    ''' dimension except Projected2D takes the 3D route.
    ''' </summary>
    Public Overrides Sub ApplyConstraintsToNormalEquations(nqs As NormalEquations, data As Data, dimensions As Dimension)
        Dim stations As ICollection(Of Station) = data.Stations.Values
        GetNetworkCenter(stations)
        If dimensions = Dimension.Projected2D Then
            ApplyConstraintsIn2DProjected(nqs, stations)
        Else
            ApplyConstraintsIn3DGeodetic(nqs, stations)
        End If
    End Sub
    Public Overrides Sub StoreAdjustedDatumNoise(nqs As NormalEquations, data As Data, dimension As Dimension, scaler As Double)
        GetStationsDatumNoise(nqs, data, data.Stations.Values, scaler)
    End Sub

    Public Overrides Sub GetMinimumConstraints(data As Data, dimension As Dimension)
        Throw New ArgumentException("Not yet written")
    End Sub

    ''' <summary>
    ''' The getter is true if any one translation is set; the setter sets or clears all three
    ''' together.
    ''' </summary>
    Public Property HasTranslations As Boolean
        Get
            Return TranslationNorth Or TranslationEast Or TranslationUp
        End Get
        Set(value As Boolean)
            TranslationNorth = value
            TranslationEast = value
            TranslationUp = value
        End Set
    End Property
    Public Property HasRotations As Boolean
        Get
            Return RotationNorth Or RotationEast Or RotationUp
        End Get
        Set(value As Boolean)
            RotationNorth = value
            RotationEast = value
            RotationUp = value
        End Set
    End Property
    Public Property HasScale As Boolean
        Get
            Return Me.Scale
        End Get
        Set(value As Boolean)
            Me.Scale = value
        End Set
    End Property
    ''' <summary>
    '''   If the Inner constraints are not a minimum it returns true, if they are it returns false
    ''' </summary>
    ''' <returns>If they are not a minimum the method returns true else they return false</returns>
    ''' <remarks></remarks>
    Default Public Overrides ReadOnly Property IsMinimum(data As Data, dimension As Dimension) As Boolean
        Get
            ' True only when the rank deficiency has more entries than the set constraints; an
            ' equal count gives False.
            Return If(NetworkRankDeficiency(data, dimension).Count > Me.Count, True, False)
        End Get
    End Property
    ''' <summary>
    ''' Counts every flag whatever the dimension, and sets the size of weightMat and dnDelx.
    ''' </summary>
    Public Overrides ReadOnly Property Count As Integer
        Get
            Dim Sum As Integer = 0
            If TranslationNorth Then
                Sum += 1
            End If
            If TranslationEast Then
                Sum += 1
            End If
            If TranslationUp Then
                Sum += 1
            End If

            If RotationNorth Then
                Sum += 1
            End If
            If RotationEast Then
                Sum += 1
            End If
            If RotationUp Then
                Sum += 1
            End If

            If Me.Scale Then
                Sum += 1
            End If
            Return Sum
        End Get
    End Property
    ''' <summary>
    '''  Returns true if the station datum uncertainty weight matrix is available
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Mainly used in adjusteding one network using other one</remarks>
    Public Overrides ReadOnly Property HasDatumNoise As Boolean
        Get
            ' Only ApplyWeightedConstraints assigns weightMat.
            Return weightMat IsNot Nothing

        End Get
    End Property

End Class

''' <summary>
''' The center and constraints use only SelectedStations, which must be filled before applying, and
''' each selected station needs its NormalEquationIndex. Datum noise is still stored for every
''' station in data. An empty selection gives a NaN center in 3D and throws in 2D.
''' </summary>
Public Class PartialInnerConstraints : Inherits InnerConstraints
#Region "Select Stations"
    Private _cs As List(Of Station)
    Public ReadOnly Property SelectedStations As List(Of Station)
        Get
            Return _cs
        End Get
    End Property
#End Region
    Sub New(proc As AdjustmentProcess)
        MyBase.New(proc)
        _cs = New List(Of Station)

    End Sub

    Public Overrides Sub ApplyConstraintsToNormalEquations(nqs As NormalEquations, data As Data, dimensions As Dimension)
        GetNetworkCenter(_cs)
        If dimensions = Dimension.Projected2D Then
            ApplyConstraintsIn2DProjected(nqs, _cs)
        Else
            ApplyConstraintsIn3DGeodetic(nqs, _cs)
        End If
    End Sub

    Public Overrides Sub StoreAdjustedDatumNoise(nqs As NormalEquations, data As Data, dimension As Dimension, scaler As Double)
        GetStationsDatumNoise(nqs, data, _cs, scaler)
    End Sub

End Class
End Namespace
