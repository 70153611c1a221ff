' Models a zenith angle in gon from one station to another, used only in 3D geodetic adjustment.
' GeodeticLinearization gives six partial derivatives for the two stations. Unless coefficients
' alone are requested, it also stores the misclosure after a mark-to-mark reduction for instrument
' and target heights. ContributeToNormalEquations and ComputeMyStatistics pass these through
' base-class helpers. _reduction is kept so that AdjustedValue can add it back.
Namespace Adjustment
Public Class ZenithAngle
    Inherits TerrestrialObservation

    ''' <summary>
    ''' Instrument height, used with _th by the mark-to-mark reduction.
    ''' </summary>
    Private _ih As Double
    Private _th As Double
    ''' <summary>
    ''' Last mark-to-mark correction in gon, refreshed whenever the misclosure is recomputed.
    ''' </summary>
    Private _reduction As Double
    Sub New(ByVal atKey As Int32, ByVal targetKey As Int32, ByVal obsValue As Double, ByVal obsStd As Double, ByVal ih As Double, ByVal th As Double)
        ' The standard deviation is scaled by 10000, matching the 10000 factor on the misclosure.
        MyBase.New(atKey, targetKey, obsValue, obsStd * 10000)
        _type = Observation.Type.ZenithAngle
        _ih = ih
        _th = th
    End Sub

    ''' <summary>
    ''' Returns six coefficients, which GetCoefficientsAsVectors splits into the from and to station
    ''' vectors. The first three use the forward angle and azimuth, and the last three also use the
    ''' backward ones.
    ''' </summary>
    Private Function GeodeticLinearization(ByVal data As Data, Optional ByVal onlyCoeffs As Boolean = False) As Double()
        'Coefficients of the linearized equations
        Dim theCoeffs(5) As Double

        'The connected stations
        Dim latp() As Double = data.Stations(_conn(0)).Coordinates()
        Dim latq() As Double = data.Stations(_conn(1)).Coordinates()

        'Foward A-B (p-q) azimuth and z-angle
        Dim zp As Double = GeodeticFunctions.VerticalAngleEquationInLocalGeodetic(latp, latq, data.Ellipsoid)
        Dim azpq As Double = GeodeticFunctions.AzimuthEquationInLocalGeodetic(latp, latq, data.Ellipsoid)

        'Backwards B-A (q-p) azimuth and z-angle
        Dim zq As Double = GeodeticFunctions.VerticalAngleEquationInLocalGeodetic(latq, latp, data.Ellipsoid)
        Dim azqp As Double = GeodeticFunctions.AzimuthEquationInLocalGeodetic(latq, latp, data.Ellipsoid)

        'Simbols in geodetic observation equation
        Dim p As Double = GeodeticFunctions.DistanceEquationInLocalGeodetic(latp, latq, data.Ellipsoid)
        Dim deltaL As Double = latq(1) - latp(1)
        Dim latap As Double = latp(0)
        Dim latbq As Double = latq(0)
        Dim R As Double = 6366.197723675814

        'Coeffs calculation
        theCoeffs(0) = (R * Math.Sin(zp) * Math.Cos(azpq) / p)
        theCoeffs(1) = (R * Math.Sin(zp) * Math.Sin(azpq) / p)
        theCoeffs(2) = -(R * Math.Cos(zp) / p)
        Dim tempA As Double = (-Math.Cos(latap) * Math.Sin(latbq) * Math.Cos(deltaL) + Math.Sin(latap) * Math.Cos(latbq) + Math.Sin(zp) * Math.Cos(zq) * Math.Cos(azqp))
        Dim tempB As Double = (p * Math.Cos(zp))
        theCoeffs(3) = (R * tempA / tempB)
        tempA = (-Math.Cos(latap) * Math.Sin(deltaL) + Math.Sin(zp) * Math.Cos(zq) * Math.Sin(azqp))
        theCoeffs(4) = (R * tempA / tempB)
        tempA = (Math.Sin(zp) * Math.Sin(zq) + Math.Sin(latap) * Math.Sin(latbq) + Math.Cos(latap) * Math.Cos(latbq) * Math.Cos(deltaL))
        theCoeffs(5) = (R * tempA / tempB)

        'Calculating observed - computed
        If Not onlyCoeffs Then
            Dim obsMinusComp As Double

            ' tempA is reused here as the same radian-to-gon factor that the other methods call
            ' toGon.
            tempA = 63.66197723675813
            zp = GeodeticFunctions.VerticalAngleEquationInLocalGeodetic(latp, latq, data.Ellipsoid)
            _reduction = Mark2MarkCorrection(p)
            ' The computed zenith is 100 gon minus the vertical angle, so this value is the
            ' computed zenith minus the reduced observation.
            obsMinusComp = 100 - (_obsValue + _reduction) - (zp * tempA)

            'Observation reduction
            If Math.Abs(obsMinusComp + 400) < Math.Abs(obsMinusComp) Then
                obsMinusComp += 400
            ElseIf Math.Abs(obsMinusComp - 400) < Math.Abs(obsMinusComp) Then
                obsMinusComp -= 400
            End If

            'Assigning observed - computed
            _resValue = obsMinusComp * 10000
        End If

        Return theCoeffs
    End Function

    Private Function DeflectionCorrection(ByVal deflecNS As Double, ByVal deflecWE As Double, ByVal azij As Double)
        Dim convFacor As Double = 4000
        deflecNS *= convFacor
        deflecWE *= convFacor

        ' Scales both deflection components and projects them onto the azimuth azij.
        Return deflecNS * Math.Cos(azij) + deflecWE * Math.Sin(azij)

    End Function

    Private Function Mark2MarkCorrection(ByVal slope As Double)
        Dim toGon As Double = 63.66197723675813
        ' Angle in gon subtended by the height difference th - ih at the observed zenith. When th
        ' equals ih the result is 0.
        Return toGon * Math.Asin(((_th - _ih) / slope) * Math.Sin(_obsValue / toGon))
    End Function

    Private Function RefractionCorrection(ByVal k As Double, ByVal slope As Double, ByVal hi As Double)
        Dim radiusAndheight As Double = 2 * (6370000 + hi)
        Dim toGon As Double = 63.66197723675813
        ' k*slope*sin z divided by twice the radius term, converted to gon.
        Dim corr As Double = toGon * k * slope * Math.Sin(_obsValue / toGon) / radiusAndheight
        Return corr
    End Function

    Public Overrides Function ObservationFromCoordinates(ByVal data As Data, ByVal dimension As Dimension) As Double
        Dim latp() As Double
        Dim latq() As Double
        Dim theObsEstim As Double
        If dimension <> Dimension.Geodetic3D Then
            Throw New Exception
        End If
        latp = data.Stations(_conn(0)).Coordinates
        latq = data.Stations(_conn(1)).Coordinates
        ' The zenith angle is pi/2 minus the vertical angle, then converted to gon.
        theObsEstim = 0.5 * Math.PI - GeodeticFunctions.VerticalAngleEquationInLocalGeodetic(latp, latq, data.Ellipsoid)
        theObsEstim *= 63.66197723675813
        ' Keeps the value within 0..400. For example, -2 gon becomes 398.
        If theObsEstim < 0 Then theObsEstim += 400

        Return theObsEstim
    End Function
    Public Overrides Sub ContributeToNormalEquations(ByVal NQ As NormalEquations, ByVal data As Data, ByVal dimensions As Dimension)
        Dim coeffs() As Double
        Dim twoDCoef As MatLibO.Vector()
        ' In other dimensions nothing is added, so the observation plays no part in the solution.
        If dimensions = Dimension.Geodetic3D Then
            coeffs = GeodeticLinearization(data)
            twoDCoef = MyBase.GetCoefficientsAsVectors(coeffs, dimensions)
            HelperAtAndTargetToNormalEquations(_resValue, twoDCoef(0), twoDCoef(1), NQ, data, dimensions)
        End If
    End Sub

    Public Overrides Sub ComputeMyStatistics(ByVal NQ As NormalEquations, ByVal data As Data, ByVal dimensions As Dimension)
        Dim coeffs() As Double
        Dim twoDCoef As MatLibO.Vector()
        If dimensions = Dimension.Geodetic3D Then
            coeffs = GeodeticLinearization(data, True)
            twoDCoef = MyBase.GetCoefficientsAsVectors(coeffs, dimensions)
            HelperObservationStatistics(twoDCoef(0), twoDCoef(1), NQ, data, dimensions)
            ' The sign of _resValue is flipped after HelperObservationStatistics and before the
            ' least-squares sum, which depends only on its square.
            _resValue *= -1
            HelperComputeLeastSquares(data)
        End If

    End Sub
    Public Overrides ReadOnly Property AdjustedValue() As Double
        Get
            ' Adds the last mark-to-mark reduction to the base adjusted value.
            Return MyBase.AdjustedValue + _reduction
        End Get
    End Property

End Class
End Namespace
