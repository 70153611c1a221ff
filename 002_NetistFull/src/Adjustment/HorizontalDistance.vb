' Models a horizontal distance between two stations for the least-squares adjustment, stored in
' metres and carried in the normal equations in centimetres. The value is given either directly
' with a scale factor, or as a slope distance and zenith angle with a propagated standard
' deviation. Each linearization returns coefficients and, unless onlyCoeffs is set, writes the
' observed-minus-computed residual to _resValue. ContributeToNormalEquations runs the full
' linearization before passing _resValue to the base helper, while ComputeMyStatistics needs
' coefficients only.
Imports MatLibO
Imports NetistFull.GeodeticFunctions

Namespace Adjustment
Public Class HorizontalDistance
    Inherits TerrestrialObservation


    Public Sub New(ByVal atKey As Integer, ByVal targetKey As Integer, ByVal value As Double, ByVal std As Double, ByVal scale As Double)
        ' The scale factor is applied to the value only; the standard deviation is converted from
        ' metres to centimetres.
        MyBase.New(atKey, targetKey, value * scale, std * 100)
        _type = Observation.Type.HorizontalDistance
    End Sub

    Public Sub New(ByVal atKey As Integer, ByVal targetKey As Integer,
                   ByVal slopeValue As Double, ByVal slopeStd As Double, ByVal zenithValue As Double,
                   ByVal zenithStd As Double, ByVal scale As Double)
        ' The base constructor call must come first, so it gets zeros, and the value and its
        ' deviation are set below.
        MyBase.New(atKey, targetKey, 0, 0)
        Me._type = Observation.Type.HorizontalDistance
        Dim conv As Double = Math.PI / 200
        ' The zenith angle is given in gons; the horizontal distance is s·sin z.
        Dim zenithRad = zenithValue * conv
        Me._obsValue = slopeValue * Math.Sin(zenithRad)
        Me._obsValue = Me._obsValue * scale
        ' Propagated variance is (σs sin z)² + (s cos z σz π/200)². For z = 100 gons, cos z is 0,
        ' so only the slope-distance deviation counts.
        Me._obsStd = (slopeStd * Math.Sin(zenithRad)) ^ 2 +
                     ((conv * zenithStd * slopeValue * Math.Cos(zenithRad)) ^ 2)
        Me._obsStd = Math.Sqrt(Me._obsStd) * 100
    End Sub

#Region "Helper methods"

    ''' <summary>
    ''' Six partials, three per station, with none for heights; each station's horizontal partials
    ''' are minus the cosine and sine of the azimuth from it toward the other station.
    ''' </summary>
    Private Function GeodeticLinearization(ByVal data As Data, Optional ByVal onlyCoeffs As Boolean = False) As Double()
        Dim Coeff(5) As Double
        Dim coord(), coord2() As Double
        coord = data.Stations(_conn(0)).Coordinates 'coordinates of A
        coord2 = data.Stations(_conn(1)).Coordinates 'coordinates of B
        Dim Aij As Double 'azimuth
        Aij = AzimuthEquationInLocalGeodetic(coord, coord2, data.Ellipsoid)
        'with respect to CK (Coordinate - Geodetic A)
        Coeff(0) = -Math.Cos(Aij)
        'with respect to CL (Coordinate - Geodetic A)
        Coeff(1) = -Math.Sin(Aij)
        'with respect to Vi (Height - Geodetic A)
        Coeff(2) = 0
        'with respect to CK (Coordinate - Geodetic B)
        Aij = AzimuthEquationInLocalGeodetic(coord2, coord, data.Ellipsoid) 'updating azimuth
        ' The target station uses the back azimuth from B to A computed just above.
        Coeff(3) = -Math.Cos(Aij)
        'with respect to CL (Coordinate - Geodetic B)
        Coeff(4) = -Math.Sin(Aij)
        'with respect to Vj (Height - Geodetic B)
        Coeff(5) = 0
        '***********************************************************
        If onlyCoeffs Then Return Coeff
        Dim Sij As Double = DistanceEquationInLocalGeodetic(coord, coord2, data.Ellipsoid) 'slope distance
        Dim Vij As Double = VerticalAngleEquationInLocalGeodetic(coord, coord2, data.Ellipsoid) 'vertical angle
        ' The computed horizontal distance is the slope distance times the cosine of the vertical
        ' angle.
        Dim tempSd As Double = _obsValue - Sij * Math.Cos(Vij)
        _resValue = tempSd * 100 'in cm
        Return Coeff
    End Function

    ''' <summary>
    ''' Horizontal distance from the current coordinates; for a dimension not listed, the function
    ''' ends without a Return and yields 0.
    ''' </summary>
    Public Overrides Function ObservationFromCoordinates(ByVal data As Data, ByVal dimension As Adjustment.Dimension) As Double
        Dim xAT() = data.Stations(_conn(0)).Coordinates
        Dim xT() = data.Stations(_conn(1)).Coordinates
        Select Case dimension
            Case Adjustment.Dimension.Geodetic2D, Adjustment.Dimension.Geodetic3D
                Dim dA = DistanceEquationInLocalGeodetic(xAT, xT, data.Ellipsoid)
                Dim vz = VerticalAngleEquationInLocalGeodetic(xAT, xT, data.Ellipsoid)
                Return (dA * Math.Cos(vz))
            Case Adjustment.Dimension.Projected2D
                Return DistanceEquationPlanar(xAT, xT)
        End Select
    End Function

    ''' <summary>
    ''' Planar partials are the unit-vector components from the at station to the target, negated
    ''' for the at station; e.g. dx 3 and dy 4 give -0.6, -0.8 and 0.6, 0.8.
    ''' </summary>
    Private Function PlanarLinearization(ByVal data As Data, Optional ByVal onlyCoeffs As Boolean = False) As Double()
        Dim Coeff(3) As Double
        Dim xAT As Double() = data.Stations(_conn(0)).Coordinates
        Dim xT As Double() = data.Stations(_conn(1)).Coordinates
        Dim distPlanar As Double = DistanceEquationPlanar(xAT, xT)
        Dim dx As Double = xT(0) - xAT(0)
        Dim dy As Double = xT(1) - xAT(1)
        Coeff(0) = -dx / distPlanar
        Coeff(1) = -dy / distPlanar
        Coeff(2) = -Coeff(0)
        Coeff(3) = -Coeff(1)
        If onlyCoeffs Then
            Return Coeff
        End If
        distPlanar = _obsValue - distPlanar
        ' Converts metres to centimetres, the unit of the standard deviation.
        _resValue = distPlanar * 100
        Return Coeff
    End Function
#End Region

    Public Overrides Sub ContributeToNormalEquations(ByVal NQ As NormalEquations, ByVal data As Data, ByVal dimensions As Adjustment.Dimension)
        Dim coeff() As Double
        Select Case dimensions
            Case Adjustment.Dimension.Geodetic2D, Adjustment.Dimension.Geodetic3D
                coeff = GeodeticLinearization(data)
            Case Adjustment.Dimension.Projected2D
                coeff = PlanarLinearization(data)
            Case Else
                ' Other dimensions add nothing to the normal equations.
                Exit Sub
        End Select

        Dim vecs = MyBase.GetCoefficientsAsVectors(coeff, dimensions)

        MyBase.HelperAtAndTargetToNormalEquations(_resValue, vecs(0), vecs(1), NQ, data, dimensions)
    End Sub

    ''' <summary>
    ''' Only the coefficients are needed here; _resValue keeps the value set by the last full
    ''' linearization.
    ''' </summary>
    Public Overrides Sub ComputeMyStatistics(ByVal NQ As NormalEquations, ByVal data As Data, ByVal dimensions As Adjustment.Dimension)
        Dim coeff() As Double
        Select Case dimensions
            Case Adjustment.Dimension.Geodetic2D, Adjustment.Dimension.Geodetic3D
                coeff = GeodeticLinearization(data, True)
            Case Adjustment.Dimension.Projected2D
                coeff = PlanarLinearization(data, True)
            Case Else
                Exit Sub
        End Select

        Dim vecs = MyBase.GetCoefficientsAsVectors(coeff, dimensions)

        MyBase.HelperObservationStatistics(vecs(0), vecs(1), NQ, data, dimensions)

        MyBase.HelperComputeLeastSquares(data)
    End Sub
End Class
End Namespace
