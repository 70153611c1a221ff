' Models a horizontal angle at a station, taken as the target azimuth minus the backsight azimuth,
' in gons. It reuses the base class's two-station machinery for the at and target stations. It
' then handles the third, backsight, station itself: an extra coefficient vector, extra
' normal-equation blocks, extra variance terms and a residual correction. Each linearization fills
' the coefficients and, unless asked for coefficients only, writes the wrapped residual in
' centesimal seconds to _resValue. For that reason ContributeToNormalEquations runs the full
' linearization before handing _resValue to the base helper. A deflection reduction is stored in
' _reduction and returned through AdjustedValue.
Imports MatLibO
Imports NetistFull.GeodeticFunctions
Namespace Adjustment
Public Class HorizontalAngle
    Inherits TerrestrialObservation


    ''' <summary>
    ''' Deflection reduction in centesimal seconds, set by DeflectionReduction and divided by 10000
    ''' in AdjustedValue.
    ''' </summary>
    Private _reduction As Double

    Public Sub New(ByVal atKey As Integer, ByVal targetKey As Integer, ByVal backSightKey As Integer, ByVal obsValue As Double, ByVal obsSd As Double)
        ' The standard deviation in gons is scaled by 10000 to centesimal seconds, the unit of
        ' _resValue.
        MyBase.New(atKey, targetKey, obsValue, obsSd * 10000)
        ' Grows the connection array to three entries, keeping the at key at index 0 and the
        ' target key at index 1; the backsight key goes in index 2, which the linearizations,
        ' index computations and BacksightStation read.
        ReDim Preserve Me._conn(2)
        Me._conn(2) = backSightKey
        _type = Observation.Type.HorizontalAngle
    End Sub

#Region "Helper Methods"

    ''' <summary>
    ''' Nine partials, three per station: indices 0-2 for the at station, 3-5 for the target and 6-8
    ''' for the backsight, each as two horizontal components then height.
    ''' </summary>
    Private Function GeodeticLinearization(ByVal data As Data, Optional ByVal onlyCoeffs As Boolean = False) As Double()
        Dim Coeff(8) As Double
        Dim coord(), coord2(), coord3() As Double
        coord = data.Stations(_conn(0)).Coordinates 'coordinates of A
        coord2 = data.Stations(_conn(1)).Coordinates 'coordinates of B
        coord3 = data.Stations(_conn(2)).Coordinates 'coordinates of C
        Dim Viz As Double 'vertical angle
        Dim Vij As Double
        Dim Aiz As Double 'azimuth
        Dim Aij As Double
        Dim Siz As Double 'slope distance
        Dim Sij As Double
        ' Suffix z refers to the backsight direction (coord3) and suffix j to the target direction
        ' (coord2).
        Viz = VerticalAngleEquationInLocalGeodetic(coord, coord3, data.Ellipsoid)
        Vij = VerticalAngleEquationInLocalGeodetic(coord, coord2, data.Ellipsoid)
        Aiz = AzimuthEquationInLocalGeodetic(coord, coord3, data.Ellipsoid)
        Aij = AzimuthEquationInLocalGeodetic(coord, coord2, data.Ellipsoid)
        Siz = DistanceEquationInLocalGeodetic(coord, coord3, data.Ellipsoid)
        Sij = DistanceEquationInLocalGeodetic(coord, coord2, data.Ellipsoid)

        ' First pass works on the backsight direction: dx differences index 1, while Ai and Ai1
        ' hold index 0 of the backsight and the at station.
        Dim dx As Double = coord3(1) - coord(1)
        Dim Ai As Double = coord3(0)
        Dim Ai1 As Double = coord(0)
        Dim dA As Double = Ai - Ai1
        'with respect to CK (Coordinate - Geodetic C)
        Dim ctR = 20000 / Math.PI
        Dim temp = 0.0
        temp = Math.Cos(dA) +
               (Math.Sin(Ai) * Math.Sin(dx)) / Math.Tan(Aiz)
        ' The backsight terms carry the opposite sign of the target terms below because the angle
        ' subtracts the backsight azimuth.
        temp = temp * (Math.Sin(Aiz) / (Siz * Math.Cos(Viz)))
        Coeff(6) = temp * ctR
        'with respect to CL (Coordinate - Geodetic C)
        temp = Math.Cos(dx) +
                Math.Sin(Ai1) * Math.Sin(dx) * Math.Tan(Aiz)
        temp = temp * (-Math.Cos(Aiz) / (Siz * Math.Cos(Viz)))
        Coeff(7) = temp * ctR
        'with respect to Vz (Height - Geodetic C)
        temp = Math.Sin(dx) +
               (Math.Sin(Ai1) * Math.Cos(dx) -
                Math.Cos(Ai1) * Math.Tan(Ai)) *
                Math.Tan(Aiz)
        temp = temp * (-Math.Cos(Aiz) * Math.Cos(Ai) / (Siz * Math.Cos(Viz)))
        Coeff(8) = temp * ctR

        'with respect to CK (Coordinate - Geodetic A)
        temp = Math.Sin(Aij) / (Sij * Math.Cos(Vij)) -
               Math.Sin(Aiz) / (Siz * Math.Cos(Viz))
        Coeff(0) = temp * ctR
        'with respect to CL (Coordinate - Geodetic A)
        temp = Math.Cos(Aiz) / (Siz * Math.Cos(Viz)) -
               Math.Cos(Aij) / (Sij * Math.Cos(Vij))
        Coeff(1) = temp * ctR
        'with respect to Vi (Height - Geodetic A)
        Coeff(2) = 0
        ' dx, Ai and Ai1 are reused for the target direction; the backsight values above are no
        ' longer needed.
        dx = coord2(1) - coord(1)
        Ai = coord2(0)
        Ai1 = coord(0)

        'with respect to CK (Coordinate - Geodetic B)
        temp = Math.Cos(Ai - Ai1) +
               Math.Sin(Ai) * Math.Sin(dx) / Math.Tan(Aij)
        temp = temp * (-Math.Sin(Aij) / (Sij * Math.Cos(Vij)))
        Coeff(3) = temp * ctR
        'with respect to CL (Coordinate - Geodetic B)
        temp = Math.Cos(dx) +
                Math.Sin(Ai1) * Math.Sin(dx) * Math.Tan(Aij)
        temp = temp * (Math.Cos(Aij) / (Sij * Math.Cos(Vij)))
        Coeff(4) = temp * ctR
        'with respect to Vj (Height - Geodetic B)
        temp = Math.Sin(dx) +
               (Math.Sin(Ai1) * Math.Cos(dx) -
                Math.Cos(Ai1) * Math.Tan(Ai)) * Math.Tan(Aij)
        temp = temp * (Math.Cos(Aij) * Math.Cos(Ai) / (Sij * Math.Cos(Vij)))
        Coeff(5) = temp * ctR
        '***********************************************************
        If onlyCoeffs Then Return Coeff
        ' The computed angle is the target azimuth minus the backsight azimuth, converted from
        ' radians to gons.
        Dim resid As Double = _obsValue - (Aij - Aiz) * 200 / Math.PI
        Dim deflection(1) As Double
        ' The reduction, in centesimal seconds, is divided by 10000 to match the residual in gons;
        ' stations without a deflection entry get none.
        If data.Deflections.TryGetValue(_conn(0), deflection) Then
            resid = resid + Me.DeflectionReduction(deflection(0), deflection(1),
                                                   Aij, Aiz, Vij, Viz) / 10000
        End If
        ' Moves the residual to its nearest equivalent across the 400-gon wrap, e.g. 399.7 becomes
        ' -0.3.
        If (Math.Abs(resid + 400)) < (Math.Abs(resid)) Then
            resid = resid + 400
        ElseIf (Math.Abs(resid - 400)) < (Math.Abs(resid)) Then
            resid = resid - 400
        End If
        _resValue = resid * 10000
        Return Coeff
    End Function

    ''' <summary>
    ''' Planar version with six partials: 0-1 for the at station, 2-3 for the target and 4-5 for the
    ''' backsight, each in centesimal seconds per centimetre through 20000/π.
    ''' </summary>
    Private Function PlanarLinearization(ByVal data As Data, Optional ByVal onlyCoeffs As Boolean = False) As Double()
        Dim Coeff(5) As Double
        Dim xAT() = data.Stations(_conn(0)).Coordinates
        Dim xF() = data.Stations(_conn(1)).Coordinates
        Dim xB() = data.Stations(_conn(2)).Coordinates
        Dim l2 As Double = DistanceEquationPlanar(xAT, xF) ^ 2
        Dim dx As Double = xF(0) - xAT(0)
        Dim dy As Double = xF(1) - xAT(1)
        Dim coefficientRadToMil As Double = 20000 / Math.PI
        ' Target partials are those of the target azimuth, -dy/d² and dx/d², with d² the squared
        ' planar distance.
        Coeff(2) = (-dy / l2) * coefficientRadToMil
        Coeff(3) = (dx / l2) * coefficientRadToMil
        l2 = DistanceEquationPlanar(xAT, xB) ^ 2
        dx = xB(0) - xAT(0)
        dy = xB(1) - xAT(1)
        ' The backsight partials have reversed signs because its azimuth is subtracted.
        Coeff(4) = (dy / l2) * coefficientRadToMil
        Coeff(5) = (-dx / l2) * coefficientRadToMil
        ' The angle depends only on coordinate differences, so in each axis the three stations'
        ' partials sum to zero, which fixes the at-station ones.
        Coeff(0) = -Coeff(2) - Coeff(4)
        Coeff(1) = -Coeff(3) - Coeff(5)
        ' Coefficient-only calls leave _resValue as last set.
        If onlyCoeffs Then Return Coeff
        Dim Az02n As Double = AzimuthEquationPlanar(xAT, xF)
        Dim Az01n As Double = AzimuthEquationPlanar(xAT, xB)
        ' Example: a target azimuth of 1.0 rad and a backsight azimuth of 0.5 rad give 0.5×200/π ≈
        ' 31.83 gons.
        Dim tempAngle As Double = (Az02n - Az01n) * 200 / Math.PI
        Dim residual As Double = Me._obsValue - tempAngle
        If (Math.Abs(residual + 400)) < (Math.Abs(residual)) Then
            residual = residual + 400
        ElseIf (Math.Abs(residual - 400)) < (Math.Abs(residual)) Then
            residual = residual - 400
        End If
        _resValue = residual * 10000
        Return Coeff
    End Function

    ''' <summary>
    ''' The reduction for the angle is the backsight direction's deflection term minus the target
    ''' direction's, in centesimal seconds; it uses the computed azimuths in radians.
    ''' </summary>
    Private Function DeflectionReduction(ByVal deflecNS As Double, ByVal deflecWE As Double,
                                         ByVal azif As Double, ByVal azib As Double,
                                         ByVal uif As Double, ByVal uib As Double)
        ' Arc seconds to centesimal seconds, about 3.086 cc per arc second.
        Dim sToCs As Double = 400.0R * 10000.0R / (360.0R * 3600.0R)
        deflecNS = deflecNS * sToCs
        deflecWE = deflecWE * sToCs
        ' Vertical angles become their complements, which serve as zenith angles in the cotangent
        ' terms.
        uif = Math.PI / 2 - uif
        uib = Math.PI / 2 - uib
        ' Nikolaou, Geit. Diktyometria, p.84
        Me._reduction = deflecNS * (Math.Sin(azib) / Math.Tan(uib) - Math.Sin(azif) / Math.Tan(uif))
        Me._reduction = Me._reduction -
                        deflecWE * (Math.Cos(azib) / Math.Tan(uib) - Math.Cos(azif) / Math.Tan(uif))
        Return Me._reduction
    End Function

    ''' <summary>
    ''' Angle from the current coordinates in gons, target azimuth minus backsight azimuth. A
    ''' negative result is raised by 400 once, e.g. 50 - 350 = -300 becomes 100; an unlisted
    ''' dimension yields 0.
    ''' </summary>
    Public Overrides Function ObservationFromCoordinates(ByVal data As Data, ByVal dimension As Adjustment.Dimension) As Double
        Dim xAT As Double() = data.Stations(_conn(0)).Coordinates
        Dim xF As Double() = data.Stations(_conn(1)).Coordinates
        Dim xB As Double() = data.Stations(_conn(2)).Coordinates
        Dim Az02n As Double
        Dim Az01n As Double
        Dim observed As Double
        Select Case dimension
            Case Adjustment.Dimension.Geodetic2D, Adjustment.Dimension.Geodetic3D
                Az02n = AzimuthEquationInLocalGeodetic(xAT, xF, data.Ellipsoid)
                Az01n = AzimuthEquationInLocalGeodetic(xAT, xB, data.Ellipsoid)
            Case Adjustment.Dimension.Projected2D
                Az02n = AzimuthEquationPlanar(xAT, xF)
                Az01n = AzimuthEquationPlanar(xAT, xB)
        End Select
        observed = Az02n - Az01n
        observed = observed * (200.0R / Math.PI)
        If observed < 0 Then observed = observed + 400
        Return observed
    End Function


    ''' <summary>
    ''' Extends the base two-vector split with a third row vector for the backsight: indices 4-5 for
    ''' planar, 6-7 for 2D geodetic and 6-8 for 3D geodetic, matching the linearization layouts.
    ''' Unsupported dimensions give Nothing.
    ''' </summary>
    Protected Overrides Function GetCoefficientsAsVectors(ByVal coeff() As Double, ByVal dimension As Adjustment.Dimension) As Vector()
        Dim vs As Vector() = MyBase.GetCoefficientsAsVectors(coeff, dimension)
        ReDim Preserve vs(2)

        Select Case dimension
            Case Adjustment.Dimension.Projected2D
                vs(2) = New Vector(New Double() {coeff(4), coeff(5)}, Vector.Type.Row)
            Case Adjustment.Dimension.Geodetic2D
                vs(2) = New Vector(New Double() {coeff(6), coeff(7)}, Vector.Type.Row)
            Case Adjustment.Dimension.Geodetic3D
                vs(2) = New Vector(New Double() {coeff(6), coeff(7), coeff(8)}, Vector.Type.Row)
            Case Else
                Return Nothing
        End Select

        Return vs
    End Function

#End Region

#Region "Functions inherited from ObservationBase"
    Public Overrides Sub ContributeToNormalEquations(ByVal NQ As NormalEquations, ByVal data As Data, ByVal dimensions As Adjustment.Dimension)
        Dim stpDim As Integer
        Dim coeff() As Double
        Dim sdInv As Double
        ' stpDim is the number of unknowns per station in the normal equations: three in geodetic
        ' 3D, two otherwise.
        Select Case dimensions
            Case Adjustment.Dimension.Geodetic3D
                stpDim = 3
                coeff = GeodeticLinearization(data)
            Case Adjustment.Dimension.Geodetic2D
                stpDim = 2
                coeff = GeodeticLinearization(data)
            Case Adjustment.Dimension.Projected2D
                stpDim = 2
                coeff = PlanarLinearization(data)
            Case Else
                Exit Sub
        End Select
        ' The weight of the observation is its inverse variance in centesimal seconds squared.
        sdInv = 1.0 / (_obsStd ^ 2)
        ' Get the coefficients as vectors
        Dim vecs() = Me.GetCoefficientsAsVectors(coeff, dimensions)
        Dim V0, VT, VB As Vector
        V0 = vecs(0)
        VT = vecs(1)
        VB = vecs(2)

        ' Contribute to normal matrix CVs
        MyBase.HelperAtAndTargetToNormalEquations(_resValue, V0, VT, NQ, data, dimensions)

        ' Compute correspondence indexes
        Dim iAT As Integer = data.Stations(_conn(0)).NormalEquationIndex
        Dim iT As Integer = data.Stations(_conn(1)).NormalEquationIndex
        Dim iB As Integer = data.Stations(_conn(2)).NormalEquationIndex
        ' Each station owns a contiguous block starting at stpDim × index: with stpDim 3 and
        ' NormalEquationIndex 4, the rows are 12 to 14.
        Dim iatInf = stpDim * (iAT + 1) - stpDim
        Dim iatSup = iatInf + stpDim - 1
        Dim iTInf = stpDim * (iT + 1) - stpDim
        Dim iTSup = iTInf + stpDim - 1
        Dim iBInf = stpDim * (iB + 1) - stpDim
        Dim iBSup = iBInf + stpDim - 1

        ' Compute Submatrices
        Dim temp As Matrix

        ' The base helper receives only V0 and VT, so every block involving the backsight is added
        ' here: its own diagonal block and both mirrored cross blocks with the at and target
        ' stations.
        temp = VB.Transpose * sdInv * VB
        NQ.Nxx.AddSubMatrix(temp, iBInf, iBSup, iBInf, iBSup)

        temp = VB.Transpose * sdInv * V0
        NQ.Nxx.AddSubMatrix(temp, iBInf, iBSup, iatInf, iatSup)
        temp = V0.Transpose * sdInv * VB
        NQ.Nxx.AddSubMatrix(temp, iatInf, iatSup, iBInf, iBSup)

        temp = VB.Transpose * sdInv * VT
        NQ.Nxx.AddSubMatrix(temp, iBInf, iBSup, iTInf, iTSup)
        temp = VT.Transpose * sdInv * VB
        NQ.Nxx.AddSubMatrix(temp, iTInf, iTSup, iBInf, iBSup)

        ' Compute Subvector
        Dim tempVec As Vector = VB.Transpose * (sdInv * _resValue)
        ' Adds the backsight's share of the right-hand side, its coefficients times the weighted
        ' residual.
        NQ.uxx.AddSubVector(tempVec, iBInf, iBSup)
    End Sub

    Public Overrides Sub ComputeMyStatistics(ByVal NQ As NormalEquations, ByVal data As Data, ByVal dimension As Adjustment.Dimension)
        Dim stpDim As Integer
        Dim coeff() As Double
        Select Case dimension
            Case Adjustment.Dimension.Geodetic3D
                stpDim = 3
                coeff = GeodeticLinearization(data, True)
            Case Adjustment.Dimension.Geodetic2D
                stpDim = 2
                coeff = GeodeticLinearization(data, True)
            Case Adjustment.Dimension.Projected2D
                stpDim = 2
                coeff = PlanarLinearization(data, True)
            Case Else
                Exit Sub
        End Select
        ' Compute correspondence indexes
        Dim iAT As Integer = data.Stations(_conn(0)).NormalEquationIndex
        Dim iT As Integer = data.Stations(_conn(1)).NormalEquationIndex
        Dim iB As Integer = data.Stations(_conn(2)).NormalEquationIndex
        Dim iatInf = stpDim * (iAT + 1) - stpDim
        Dim iatSup = iatInf + stpDim - 1
        Dim iTInf = stpDim * (iT + 1) - stpDim
        Dim iTSup = iTInf + stpDim - 1
        Dim iBInf = stpDim * (iB + 1) - stpDim
        Dim iBSup = iBInf + stpDim - 1

        ' Get coefficients as vectors
        Dim vecs() = Me.GetCoefficientsAsVectors(coeff, dimension)
        Dim V0 As Vector = vecs(0)
        Dim VT As Vector = vecs(1)
        Dim VB As Vector = vecs(2)


        ' These blocks of NQ.Nxx, at the at-backsight, target-backsight and backsight-backsight
        ' positions, feed the backsight terms of the variance.
        Dim NqX0XB As Matrix = NQ.Nxx.GetSubMatrix(iatInf, iatSup, iBInf, iBSup)
        Dim NqXTXB As Matrix = NQ.Nxx.GetSubMatrix(iTInf, iTSup, iBInf, iBSup)
        Dim NqXBXB As Matrix = NQ.Nxx.GetSubMatrix(iBInf, iBSup, iBInf, iBSup)

        ' The helper receives only V0 and VT. The backsight parts of _adjVariance and _resValue
        ' are added after it and before HelperComputeLeastSquares, so this order must be kept.
        MyBase.HelperObservationStatistics(V0, VT, NQ, data, dimension)

        ' Adjusted variance Part
        _adjVariance = _adjVariance + ((VB * NqXBXB * VB.Transpose) +
                                       (2 * V0 * NqX0XB * (VB.Transpose)) +
                                       (2 * VT * NqXTXB * (VB.Transpose)))

        ' With symmetric matrix blocks, each cross term of the quadratic form appears twice, hence
        ' the factors of 2 above. The backsight block of NQ.uxx is read here so that its share
        ' VB·u can be subtracted from the residual.
        Dim Nigb As Vector = NQ.uxx.GetSubVector(iBInf, iBSup)

        _resValue = _resValue - (VB * Nigb)

        HelperComputeLeastSquares(data)
    End Sub
#End Region

    Public Overrides ReadOnly Property AdjustedValue() As Double
        Get
            ' The deflection reduction is converted from centesimal seconds to gons and added to
            ' the base adjusted angle.
            Return MyBase.AdjustedValue + Me._reduction / 10000
        End Get
    End Property

    ' These offer keys to backsight station..
    Public Default ReadOnly Property BacksightStation(ByVal data As Data) As Station
        Get
            ' Default property returning the data.Stations entry keyed by Connected(2).
            Return data.Stations(Connected(2))
        End Get
    End Property
End Class
End Namespace
