' Models one azimuth observation from an at-station to a target, both in gons, for a least-squares
' network adjustment in planar (projected) or local geodetic coordinates.
' ContributeToNormalEquations picks the planar or geodetic linearization by dimension. That call
' fills the coefficient array and also stores the misclosure in _resValue in centesimal seconds
' (gon × 10000), which the base helper then adds to the normal equations. ComputeMyStatistics
' reruns the linearization in coefficient-only mode. When the at-station has a deflection of the
' vertical, the reduction is kept in _reduction and added back in AdjustedValue.
Imports NetistFull.GeodeticFunctions
Imports MatLibO

Namespace Adjustment
Public Class Azimuth
    Inherits TerrestrialObservation


    ''' <summary>
    ''' Deflection reduction in centesimal seconds, written only by DeflectionReduction and keeping
    ''' its last value (0 until first set); AdjustedValue divides it by 10000 to add it in gons.
    ''' </summary>
    Private _reduction As Double

    Public Sub New(ByVal atKey As Integer, ByVal targetKey As Integer, ByVal obsValue As Double, ByVal obsStd As Double)
        ' The standard deviation in gons is multiplied by 10000 so it is in the same
        ' centesimal-second unit as _resValue.
        MyBase.New(atKey, targetKey, obsValue, obsStd * 10000)
        _type = Observation.Type.Azimuth
    End Sub

#Region "Helper Methods"

    ''' <summary>
    ''' Builds four planar partials of the azimuth (at x, at y, target x, target y); unless
    ''' onlyCoeffs is set, it also stores the wrapped residual in _resValue.
    ''' </summary>
    Private Function CoefficientsPlanar(ByVal data As Data, Optional ByVal onlyCoeffs As Boolean = False) As Double()
        Dim Coeff(3) As Double
        Dim xAT As Double() = data.Stations(_conn(0)).Coordinates
        Dim xT As Double() = data.Stations(_conn(1)).Coordinates
        ' The planar distance is squared below with Math.Pow, giving d² for the partials dy/d² and
        ' -dx/d².
        Dim distSQ As Double = DistanceEquationPlanar(xAT, xT)
        Dim dx As Double = xT(0) - xAT(0)
        Dim dy As Double = xT(1) - xAT(1)
        ' 20000/π is 200/π (radians to gons) times 10000 (gons to centesimal seconds) divided by
        ' 100, which matches coordinate corrections in centimetres as used by the distance
        ' observations.
        Dim radToMil As Double = 20000 / Math.PI
        Coeff(0) = (dy / Math.Pow(distSQ, 2)) * radToMil
        Coeff(1) = (-dx / Math.Pow(distSQ, 2)) * radToMil
        ' The azimuth depends only on coordinate differences, so the target partials are the
        ' negatives of the at-station ones.
        Coeff(2) = -Coeff(0)
        Coeff(3) = -Coeff(1)
        ' Coefficient-only calls return here and leave _resValue untouched.
        If onlyCoeffs Then
            Return Coeff
        End If
        Dim tempAZ As Double
        tempAZ = AzimuthEquationPlanar(xAT, xT)
        tempAZ = tempAZ * (200 / Math.PI)
        Dim residual As Double = Me._obsValue - tempAZ
        ' Wraps the residual across the 0/400 gon seam: with observed 399.9 and computed 0.1 the
        ' raw 399.8 becomes -0.2, because |399.8 - 400| is smaller.
        If (Math.Abs(residual + 400)) < (Math.Abs(residual)) Then
            residual = residual + 400
        ElseIf (Math.Abs(residual - 400)) < (Math.Abs(residual)) Then
            residual = residual - 400
        End If
        _resValue = residual * 10000
        Return Coeff
    End Function

    ''' <summary>
    ''' Geodetic counterpart with six partials, three per station (two horizontal components, then
    ''' height), built from the local-geodetic azimuth, vertical angle and slope distance.
    ''' </summary>
    Private Function GeodeticLinearization(ByVal data As Data, Optional ByVal onlyCoeffs As Boolean = False) As Double()
        Dim Coeff(5) As Double
        Dim coord(), coord2() As Double
        coord = data.Stations(_conn(0)).Coordinates 'coordinates of A
        coord2 = data.Stations(_conn(1)).Coordinates 'coordinates of B
        Dim Vij As Double 'vertical angle
        Dim Aij As Double 'azimuth
        Dim Sij As Double 'slope distance
        Vij = VerticalAngleEquationInLocalGeodetic(coord, coord2, data.Ellipsoid)
        Aij = AzimuthEquationInLocalGeodetic(coord, coord2, data.Ellipsoid)
        Sij = DistanceEquationInLocalGeodetic(coord, coord2, data.Ellipsoid)
        ' Index 1 is differenced between the stations, and index 0 is the value
        ' DeflectionReduction receives as the latitude fi.
        Dim dx As Double = coord2(1) - coord(1)
        Dim Ai As Double = coord(0)
        Dim Aj As Double = coord2(0)
        Dim dA As Double = Aj - Ai
        Dim ctR As Double = 20000 / Math.PI
        'with respect to CK (Coordinate - Geodetic A)
        Coeff(0) = (ctR * Math.Sin(Aij)) / (Sij * Math.Cos(Vij))
        'with respect to CL (Coordinate - Geodetic A)
        Coeff(1) = (-ctR * Math.Cos(Aij)) / (Sij * Math.Cos(Vij))
        'with respect to Vi (Height - Geodetic A)
        Coeff(2) = 0
        'with respect to CK (Coordinate - Geodetic B)
        Dim temp As Double = Math.Cos(dA) + ((Math.Sin(Aj) * Math.Sin(dx)) / Math.Tan(Aij))
        Coeff(3) = -Coeff(0) * temp
        'with respect to CL (Coordinate - Geodetic B)
        temp = Math.Cos(dx) - (Math.Sin(Ai) * Math.Sin(dx) * Math.Tan(Aij))
        Coeff(4) = -Coeff(1) * temp
        'with respect to Vj (Height - Geodetic B)
        temp = Math.Sin(dx) + Math.Tan(Aij) * (Math.Sin(Ai) * Math.Cos(dx) - Math.Cos(Ai) * Math.Tan(Aj))
        Coeff(5) = -Coeff(1) * Math.Cos(Aj) * temp
        '***********************************************************
        If onlyCoeffs Then Return Coeff
        ' NOTE: azimuth results are converted to gons; the reduction in centesimal seconds is converted to gons before it is added
        Dim resid As Double = 0
        ctR = 200 / Math.PI
        resid = Me._obsValue - Aij * ctR
        Dim deflection(1) As Double
        ' Deflections are looked up by the at-station key; without an entry no reduction is
        ' applied to the residual.
        If data.Deflections.TryGetValue(_conn(0), deflection) Then
            ' The reduction comes back in centesimal seconds, so it is divided by 10000 before
            ' being added to the residual in gons.
            resid = resid + Me.DeflectionReduction(deflection(0), deflection(1),
                                                   coord(0), Vij) / 10000
        End If
        If (Math.Abs(resid + 400)) < (Math.Abs(resid)) Then
            resid = resid + 400
        ElseIf (Math.Abs(resid - 400)) < (Math.Abs(resid)) Then
            resid = resid - 400
        End If
        _resValue = resid * 10000
        Return Coeff
    End Function

    ' Nikolaou: Grut. Diktyometrisis, p.74
    Private Function DeflectionReduction(ByVal deflecNS As Double, ByVal deflecWE As Double,
                                         ByVal fi As Double, ByVal uij As Double) As Double
        ' Turns the vertical angle into its complement, which serves as the zenith angle in the
        ' cotangent term.
        uij = Math.PI / 2 - uij
        Dim centToRad As Double = Math.PI / 200
        ' Arc seconds to centesimal seconds: 400×10000/(360×3600) ≈ 3.086, so a 10-arc-second
        ' deflection becomes about 30.86 cc.
        Dim sToCs As Double = 400.0R * 10000.0R / (360.0R * 3600.0R)
        deflecNS = deflecNS * sToCs
        deflecWE = deflecWE * sToCs
        ' Uses the observed azimuth, not the computed one, for the sine and cosine terms; the
        ' result is also kept for AdjustedValue.
        Me._reduction = -deflecWE * Math.Tan(fi) -
                (deflecNS * Math.Sin(Me._obsValue * centToRad) -
                deflecWE * Math.Cos(Me._obsValue * centToRad)) / Math.Tan(uij)
        Return _reduction
    End Function

    ''' <summary>
    ''' Returns the azimuth from the current coordinates in gons. A negative angle is shifted by 400
    ''' once, and an unlisted dimension leaves Az at 0.
    ''' </summary>
    Public Overrides Function ObservationFromCoordinates(ByVal data As Data, ByVal dimension As Adjustment.Dimension) As Double
        Dim xAT As Double() = data.Stations(_conn(0)).Coordinates
        Dim xT As Double() = data.Stations(_conn(1)).Coordinates
        Dim Az As Double
        Select Case dimension
            Case Adjustment.Dimension.Geodetic2D, Adjustment.Dimension.Geodetic3D
                Az = AzimuthEquationInLocalGeodetic(xAT, xT, data.Ellipsoid)
            Case Adjustment.Dimension.Projected2D
                Az = AzimuthEquationPlanar(xAT, xT)
        End Select
        Az = Az * (200.0R / Math.PI)
        If Az < 0 Then Az = Az + 400
        Return Az
    End Function

#End Region

#Region "Functions inherited from ObservationsBase"

    ''' <summary>
    ''' The linearization must run first because it writes _resValue, which is then passed to the
    ''' base helper together with the at and target coefficient vectors.
    ''' </summary>
    Public Overrides Sub ContributeToNormalEquations(ByVal NQ As NormalEquations, ByVal data As Data, ByVal dimension As Adjustment.Dimension)
        ' Gather coefficients
        Dim coeff() As Double
        Select Case dimension
            Case Adjustment.Dimension.Geodetic2D, Adjustment.Dimension.Geodetic3D
                coeff = GeodeticLinearization(data)
            Case Adjustment.Dimension.Projected2D
                coeff = CoefficientsPlanar(data)
            ' Other dimensions add nothing to the normal equations.
            Case Else
                Exit Sub
        End Select
        Dim vecs = MyBase.GetCoefficientsAsVectors(coeff, dimension)
        MyBase.HelperAtAndTargetToNormalEquations(_resValue, vecs(0), vecs(1), NQ, data, dimension)
    End Sub

    ''' <summary>
    ''' Only the coefficients are needed here; _resValue is not recomputed.
    ''' </summary>
    Public Overrides Sub ComputeMyStatistics(ByVal NQ As NormalEquations, ByVal data As Data, ByVal dimension As Adjustment.Dimension)
        Dim coeff() As Double
        Select Case dimension
            Case Adjustment.Dimension.Geodetic2D, Adjustment.Dimension.Geodetic3D
                coeff = GeodeticLinearization(data, True)
            Case Adjustment.Dimension.Projected2D
                coeff = CoefficientsPlanar(data, True)
            Case Else
                Exit Sub
        End Select
        Dim vecs = MyBase.GetCoefficientsAsVectors(coeff, dimension)
        MyBase.HelperObservationStatistics(vecs(0), vecs(1), NQ, data, dimension)

        MyBase.HelperComputeLeastSquares(data)
    End Sub
#End Region

    Public Overrides ReadOnly Property AdjustedValue As Double
        Get
            ' Adds the deflection reduction back, converting it from centesimal seconds to gons.
            Return (MyBase.AdjustedValue + Me._reduction / 10000)
        End Get
    End Property
End Class
End Namespace
