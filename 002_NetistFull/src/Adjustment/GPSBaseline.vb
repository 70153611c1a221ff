' Represents a GPS baseline between two stations as a three-component observation with a full 3x3
' covariance, usable only in 3D geodetic adjustment. The covariance is kept as six triangular
' values, scaled on construction and optionally by an a-priori factor. GeodeticDerivation builds
' the computed vector from geocentric positions, the coefficient blocks for both stations and,
' when present, a block for the nuisance GPS parameters. It also stores the scaled misclosure.
' ContributeToNormalEquations weights these blocks into NQ. After the solve, ComputeMyStatistics
' propagates the covariance blocks onto the baseline to get the adjusted covariance, residuals and
' redundancy that the reporting properties read.
Imports MatLibO
Namespace Adjustment
Public Class GPSBaseline
    Inherits Observation

    Public Enum VectorComponent
        DX = 0
        DY = 1
        DZ = 2
    End Enum

    ''' <summary>
    ''' Observed DX, DY, DZ, indexed directly by VectorComponent.
    ''' </summary>
    Private _obsValue() As Double
    ''' <summary>
    ''' Six covariance values in the order xx, xy, xz, yy, yz, zz, as unpacked by
    ''' GetVarianceAsMatrix. The diagonal sits at indices 0, 3 and 5.
    ''' </summary>
    Private _obsVariance() As Double
    ''' <summary>
    ''' Misclosure times 100 after GeodeticDerivation. ComputeMyStatistics replaces it with the
    ''' residual.
    ''' </summary>
    Private _resValue() As Double
    ''' <summary>
    ''' Adjusted covariance in the same triangular layout. It is filled only by ComputeMyStatistics,
    ''' so the AdjustedSd, ResidualSd, Redundancy and ExternalNormError properties need that call
    ''' first.
    ''' </summary>
    Private _adjVariance() As Double
    ''' <summary>
    ''' vec and var are array references kept as they are. The in-place scaling below therefore also
    ''' changes the caller's var array, and var needs at least six entries.
    ''' </summary>
    Sub New(ByVal atKey As Int32, ByVal toKey As Int32, ByVal vec() As Double, ByVal var() As Double)
        ReDim _conn(1)
        _conn(0) = atKey
        _conn(1) = toKey
        _obsValue = vec
        _obsVariance = var
        For i As Int32 = 0 To 5
            ' The factor 10000 = 100^2 matches the factor 100 on the misclosure, so weights and
            ' residuals are in the same scaled units. The 0.01 in the reporting properties scales
            ' them back.
            _obsVariance(i) *= 10000.0
        Next
        _type = Type.GpsBaseline
    End Sub


    Public Overrides Sub ApplyAprioriVariance(ByVal apriori As Double)
        For i As Int32 = 0 To 5
            ' Scales the whole covariance. A factor of 4, for instance, doubles every reported
            ' observed standard deviation.
            _obsVariance(i) *= apriori
        Next
    End Sub

    ''' <summary>
    ''' Returns three blocks. Block 0 is minus the local-to-cartesian matrix at the from station,
    ''' block 1 is that matrix at the to station, and block 2 is the nuisance block, which is
    ''' Nothing when there are no nuisance parameters. Unless onlyCoeffs is set, it also overwrites
    ''' _resValue with the fresh misclosure.
    ''' </summary>
    Public Function GeodeticDerivation(ByVal data As Data, Optional ByVal onlyCoeffs As Boolean = False) As Matrix()
        Dim ell As Ellipsoid = data.Ellipsoid
        'Coeffs of the linearized equations
        Dim latp As Double() = data.Stations(_conn(0)).Coordinates()
        Dim xyzp As Double() = GeodeticFunctions.GeodeticToGeocentric(latp(0), latp(1), latp(2), ell)
        Dim latq As Double() = data.Stations(_conn(1)).Coordinates()
        Dim xyzq As Double() = GeodeticFunctions.GeodeticToGeocentric(latq(0), latq(1), latq(2), ell)

        'Coeff calculation
        Dim coeff As New Vector(2, Vector.Type.ColumnVector)
        ' The computed baseline is the to-station geocentric position minus the from-station one.
        For i As Int32 = 0 To 2
            coeff.Element(i) = xyzq(i) - xyzp(i)
        Next

        'Differetial matrix local to cartesian
        Dim linearizationMatrices(2) As Matrix
        linearizationMatrices(0) = GeodeticFunctions.DifferentialMatrixLocal2Cartesian(latp(0), latp(1), ell)
        ' Negated because the baseline grows as the from station moves the opposite way: Xq - Xp.
        linearizationMatrices(0).MultiplySame(-1)
        linearizationMatrices(1) = GeodeticFunctions.DifferentialMatrixLocal2Cartesian(latq(0), latq(1), ell)

        'Adding GPS Parameter coeffs
        If Not data.NuissanceGPSParameters Is Nothing Then
            With data.NuissanceGPSParameters
                Dim rn As Matrix = .GetMatrixRNorth()
                Dim re As Matrix = .GetMatrixREast()
                Dim ru As Matrix = .GetMatrixRUp()
                Dim secFactor As Double = 0.00048481368110953597
                ' Four rows are built from the scaled baseline and its three rotations, then
                ' transposed into a 3x4 block. Each column belongs to one nuisance parameter,
                ' matching the 0..3 ranges used for Ngg, Nxg and ugg.
                linearizationMatrices(2) = New MatLibO.Matrix({ _
                                                (coeff * 0.0001).Data, _
                                                (rn * coeff * secFactor).Data, _
                                                (re * coeff * secFactor).Data, _
                                                (ru * coeff * secFactor).Data _
                                                }).Transpose
            End With
        End If

        'Leave only coeffs
        If onlyCoeffs Then
            ' Returning here leaves _resValue as it was, which ComputeMyStatistics relies on.
            Return linearizationMatrices
        End If

        'Calculating observed - computed
        Dim oMc As Vector = New Vector(_obsValue, Vector.Type.ColumnVector) - coeff
        ' Scaled by 100 to match the 10000 factor on the variances.
        oMc.MultiplySame(100)
        _resValue = oMc.Data

        Return linearizationMatrices
    End Function

    ''' <summary>
    ''' Retrieves a symmetric matrix separately for inverse or non inverse
    ''' </summary>
    Private Function GetVarianceAsMatrix(ByVal triangular() As Double, ByVal inverse As Boolean) As Matrix
        'Invert only if requested
        If inverse Then
            ' The Boolean result of Inverse3x3 is not used. On failure quatro holds six zeros,
            ' which become an all-zero weight matrix.
            Dim quatro() As Double = {}
            Inverse3x3(triangular, quatro)
            triangular = quatro
        End If
        'Convert to matrix
        Dim matrixVal()() As Double = _
        {New Double() {triangular(0), triangular(1), triangular(2)}, _
         New Double() {triangular(1), triangular(3), triangular(4)}, _
         New Double() {triangular(2), triangular(4), triangular(5)}}
        Return New Matrix(matrixVal)
    End Function

    ''' <summary>
    ''' Inverts a 3x3 covariance matrix, given in a triangular form
    ''' </summary>
    Private Function Inverse3x3(ByVal input() As Double, ByRef output() As Double) As Boolean

        ' Sized and zeroed first, so every early return hands back six zeros.
        ReDim output(5)
        'Explicit inversion
        If input(0) <= 0 Or input(3) <= 0 Or input(5) <= 0 Then
            Return False
        End If
        ' Determinant of the symmetric matrix, expanded along the first row using only the six
        ' stored terms.
        Dim determ As Double = input(0) * (input(3) * input(5) - input(4) ^ 2)
        determ -= input(1) * (input(1) * input(5) - input(2) * input(4))
        determ += input(2) * (input(1) * input(4) - input(2) * input(3))
        If determ = 0 Then
            Return False
        End If
        ' Each entry is a cofactor over the determinant, and dividing by -determ applies the sign
        ' of the off-diagonal cofactors. For example, the diagonal input 4,0,0,1,0,2 gives determ
        ' 8 and the output 0.25,0,0,1,0,0.5.
        output(0) = (input(3) * input(5) - input(4) ^ 2) / determ
        output(1) = (input(1) * input(5) - input(2) * input(4)) / -determ
        output(2) = (input(1) * input(4) - input(3) * input(2)) / determ
        output(3) = (input(0) * input(5) - input(2) ^ 2) / determ
        output(4) = (input(0) * input(4) - input(2) * input(1)) / -determ
        output(5) = (input(0) * input(3) - input(1) ^ 2) / determ
        ' Rejects an inverse whose diagonal is not positive, which happens when the input is not
        ' positive definite.
        If output(0) <= 0 Or output(3) <= 0 Or output(5) <= 0 Then
            Return False
        End If
        Return True
    End Function

    Public Overrides Sub ContributeToNormalEquations(ByVal NQ As NormalEquations, ByVal data As Data, ByVal dimensions As Dimension)

        If (dimensions <> Dimension.Geodetic3D) Then
            Throw New Exception("GPS available only in 3D mode")
        End If

        Dim numCoords As Int32 = 3

        'Stat of Observation
        Dim obs As Matrix = GetVarianceAsMatrix(_obsVariance, True)

        'Get coeffs for the adjustment
        Dim p As Int32 = data.Stations(_conn(0)).NormalEquationIndex
        Dim q As Int32 = data.Stations(_conn(1)).NormalEquationIndex
        Dim i, j, m, n As Int32
        ' Besides the coefficients, this also refreshes _resValue with the misclosure at the
        ' current coordinates.
        Dim coeffs() As Matrix = GeodeticDerivation(data)
        ' i..j and m..n are the three rows of each station's block in Nxx. For example,
        ' NormalEquationIndex 2 gives 6..8.
        i = numCoords * p
        j = i + numCoords - 1
        m = numCoords * q
        n = m + numCoords - 1

        'Contribute to NQ
        Dim temp As Matrix

        'A^t C A
        temp = coeffs(0).Transpose * obs * coeffs(0)
        ' The two diagonal blocks and the two cross blocks together form A^T W A for the pair of
        ' stations.
        NQ.Nxx.AddSubMatrix(temp, i, j, i, j)
        '
        temp = coeffs(1).Transpose * obs * coeffs(1)
        NQ.Nxx.AddSubMatrix(temp, m, n, m, n)
        '
        temp = coeffs(0).Transpose * obs * coeffs(1)
        NQ.Nxx.AddSubMatrix(temp, i, j, m, n)
        '
        temp = coeffs(1).Transpose * obs * coeffs(0)
        NQ.Nxx.AddSubMatrix(temp, m, n, i, j)

        ' A^t C r
        Dim resVector As New Vector(_resValue, Vector.Type.ColumnVector)
        ' W times the scaled misclosure, shared by both station blocks and the nuisance block.
        Dim tempVec As Vector = obs * resVector
        Dim tempVecToB As Vector
        '
        tempVecToB = coeffs(0).Transpose * tempVec
        NQ.uxx.AddSubVector(tempVecToB, i, j)
        '
        tempVecToB = coeffs(1).Transpose * tempVec
        NQ.uxx.AddSubVector(tempVecToB, m, n)

        If Not data.NuissanceGPSParameters Is Nothing Then
            temp = coeffs(2).Transpose * obs * coeffs(2)
            ' The four nuisance parameters occupy indices 0..3 of Ngg and ugg, so every baseline
            ' adds into the same block. The cross terms go into each station's rows of Nxg.
            NQ.Ngg.AddSubMatrix(temp, 0, 3, 0, 3)

            temp = coeffs(0).Transpose * obs * coeffs(2)
            NQ.Nxg.AddSubMatrix(temp, i, j, 0, 3)
            '
            temp = coeffs(1).Transpose * obs * coeffs(2)
            NQ.Nxg.AddSubMatrix(temp, m, n, 0, 3)

            tempVecToB = coeffs(2).Transpose * tempVec
            NQ.ugg.AddSubVector(tempVecToB, 0, 3)
        End If

    End Sub

    ''' <summary>
    ''' Runs after the solve and reads Nxx, Ngg and Nxg as covariance blocks and uxx and ugg as
    ''' corrections. It asks only for coefficients, so _resValue still holds the misclosure stored
    ''' during ContributeToNormalEquations, and that value is turned into the residual here.
    ''' </summary>
    Public Overrides Sub ComputeMyStatistics(ByVal NQ As NormalEquations, ByVal data As Data, ByVal dimensions As Dimension)

        Dim gpsParamsEstimated As Boolean = Not data.NuissanceGPSParameters Is Nothing

        'Get stochastics and observation of no terrestrial
        Dim coeffMatrices() As Matrix = GeodeticDerivation(data, True)

        Dim dX As Matrix = coeffMatrices(0)
        Dim dY As Matrix = coeffMatrices(1)
        ' dG is Nothing without nuisance parameters, and it is only used inside the
        ' gpsParamsEstimated branches.
        Dim dG As Matrix = coeffMatrices(2)

        Dim p, q As Int32
        p = 3 * data.Stations(_conn(0)).NormalEquationIndex
        q = 3 * data.Stations(_conn(1)).NormalEquationIndex

        Dim nxx1, nxx2, nxx As Matrix
        nxx1 = NQ.Nxx.GetSubMatrix(p, p + 2, p, p + 2)
        nxx2 = NQ.Nxx.GetSubMatrix(p, p + 2, q, q + 2)
        Dim nxx3 As Matrix = NQ.Nxx.GetSubMatrix(q, q + 2, q, q + 2)
        nxx2 = dX * nxx2 * dY.Transpose
        ' A Q A^T for two stations: both diagonal blocks plus the cross block dX Qpq dY^T, added
        ' once as is and once transposed.
        nxx = dX * nxx1 * dX.Transpose + dY * nxx3 * dY.Transpose + nxx2 + nxx2.Transpose

        If gpsParamsEstimated Then

            nxx.AddSame(dG * NQ.Ngg * dG.Transpose)

            nxx1 = NQ.Nxg.GetSubMatrix(p, p + 2, 0, 3)
            nxx2 = NQ.Nxg.GetSubMatrix(q, q + 2, 0, 3)
            nxx3 = dX * nxx1 * dG.Transpose + dY * nxx2 * dG.Transpose
            nxx.SubtractSame(nxx3 + nxx3.Transpose)
        End If

        ' Stored in the same triangular layout as _obsVariance, so indices 0, 3 and 5 give the
        ' diagonal variances.
        _adjVariance = _
        {nxx.Element(0, 0), nxx.Element(0, 1), nxx.Element(0, 2), _
                            nxx.Element(1, 1), nxx.Element(1, 2), _
                                               nxx.Element(2, 2)}

        'Residual vector
        Dim xp, xq As Vector
        xp = NQ.uxx.GetSubVector(p, p + 2)
        xq = NQ.uxx.GetSubVector(q, q + 2)
        Dim res As New Vector(_resValue, Vector.Type.ColumnVector)
        ' Residual is the misclosure minus the adjusted change of the baseline, dX*xp + dY*xq, and
        ' minus dG*g when nuisance parameters exist.
        res.SubtractSame(dX * xp + dY * xq)
        If gpsParamsEstimated Then res.SubtractSame(dG * NQ.ugg)
        _resValue = res.Data
        Dim obs As Matrix = GetVarianceAsMatrix(_obsVariance, True)
        ' Adds the quadratic form r^T W r of the three residuals to this observation type's sum.
        data.Observations.Stats(_type).LeastSquares += _
        res.Transpose * obs * res
        data.Observations.Stats(_type).Redundancy += Redundancy

    End Sub

    Default Public ReadOnly Property AtStation(ByVal data As Data) As Station
        Get
            Return data.Stations(Connected(0))
        End Get
    End Property

    Public ReadOnly Property ToStation(ByVal data As Data) As Station
        Get
            Return data.Stations(Connected(1))
        End Get
    End Property

    Public ReadOnly Property ObservedVector(ByVal v As VectorComponent) As Double
        Get
            Return _obsValue(v)
        End Get
    End Property

    Public ReadOnly Property ObservedSd(ByVal v As VectorComponent) As Double
        Get
            Dim var As Double
            Select Case v
                Case VectorComponent.DX
                    ' The diagonal variances sit at indices 0, 3 and 5 of the triangular layout.
                    var = _obsVariance(0)
                Case VectorComponent.DY
                    var = _obsVariance(3)
                Case Else
                    var = _obsVariance(5)
            End Select
            Return Math.Sqrt(var) * 0.01
        End Get
    End Property

    Public ReadOnly Property AdjustedVector(ByVal v As VectorComponent) As Double
        Get
            ' The residual is scaled back by 0.01 before being subtracted from the observed
            ' component.
            Return _obsValue(v) - _resValue(v) * 0.01
        End Get
    End Property

    Public ReadOnly Property AdjustedSd(ByVal v As VectorComponent) As Double
        Get
            Dim var As Double
            Select Case v
                Case VectorComponent.DX
                    var = _adjVariance(0)
                Case VectorComponent.DY
                    var = _adjVariance(3)
                Case Else
                    var = _adjVariance(5)
            End Select
            Return Math.Sqrt(var) * 0.01
        End Get
    End Property

    Public ReadOnly Property ResidualVector(ByVal v As VectorComponent) As Double
        Get
            Return _resValue(v) * 0.01
        End Get
    End Property

    Public ReadOnly Property ResidualSd(ByVal v As VectorComponent) As Double
        Get
            Dim obsVariance As Double
            Dim adjVariance As Double
            Select Case v
                Case VectorComponent.DX
                    obsVariance = _obsVariance(0)
                    adjVariance = _adjVariance(0)
                Case VectorComponent.DY
                    obsVariance = _obsVariance(3)
                    adjVariance = _adjVariance(3)
                Case Else
                    obsVariance = _obsVariance(5)
                    adjVariance = _adjVariance(5)
            End Select
            Dim var As Double = obsVariance - adjVariance
            ' Clamped at zero so that rounding cannot feed a negative variance to Sqrt.
            Return Math.Sqrt(Math.Max(var, 0)) * 0.01
        End Get
    End Property

    Public ReadOnly Property Redundancy() As Double
        Get
            ' Adds the diagonal of I - W*Qadj, with each term clamped at zero, so one baseline
            ' contributes between 0 and 3 to the total redundancy.
            Dim obs As Matrix = GetVarianceAsMatrix(_obsVariance, True)
            Dim adj As Matrix = GetVarianceAsMatrix(_adjVariance, False)
            Dim nabla As Matrix = obs * adj
            Return Math.Max(1 - nabla.Element(0, 0), 0) + _
            Math.Max(1 - nabla.Element(1, 1), 0) + Math.Max(1 - nabla.Element(2, 2), 0)
        End Get
    End Property

    Public ReadOnly Property ExternalNormError(ByVal apostVariance As Double, ByVal dof As Int32) As Double
        Get
            Dim diffVarianceV(5) As Double
            For i As Int32 = 0 To 5
                ' Residual covariance, taken elementwise on the triangular values as observed
                ' minus adjusted.
                diffVarianceV(i) = _obsVariance(i) - _adjVariance(i)
            Next
            Dim res As New Vector(_resValue, Vector.Type.ColumnVector)
            Dim diff As Matrix = GetVarianceAsMatrix(diffVarianceV, True)
            ' Quadratic form r^T Qvv^-1 r, averaged over three components and divided by the
            ' a-posteriori variance.
            Dim u As Double = res.Transpose * diff * res
            u /= 3 * apostVariance
            'T-Student test
            Return Math.Sqrt(u * (dof - 3) / (dof - 3 * u))
        End Get
    End Property

End Class
End Namespace
