' Converts between geodetic coordinates (latitude, longitude and height, in radians and metres)
' and geocentric X, Y, Z on a given ellipsoid. It also builds the partial-derivative matrices that
' carry small changes between the geodetic, geocentric and local north-east-up frames, and
' evaluates observation equations for distance, azimuth and vertical angle. The ellipsoidal
' observation functions first pass both points through GeodeticToGeocentric, then rotate the
' geocentric difference into the local frame at the first point. The planar ones work directly on
' metric grid coordinates.
Imports MatLibO

Public Class GeodeticFunctions
    ''' <summary>
    ''' Angles must be in radians. The Z term scales N by (1 − e1st), so e1st stands where the
    ''' squared eccentricity does. Example: latitude 0, longitude 0 gives X = N + h, Y = 0, Z = 0.
    ''' </summary>
    Public Shared Function GeodeticToGeocentric(latitude As Double, longitude As Double, h As Double, ellipsoid As Ellipsoid) As Double()
        Dim e1st As Double = ellipsoid.e1st
        Dim N As Double = ellipsoid.getN(latitude)
        Dim X As Double = (N + h) * Math.Cos(latitude) * Math.Cos(longitude)
        Dim Y As Double = (N + h) * Math.Cos(latitude) * Math.Sin(longitude)
        Dim Z As Double = ((1 - e1st) * N + h) * Math.Sin(latitude)

        Return {X, Y, Z}
    End Function


    ''' <summary>
    ''' Inverse of GeodeticToGeocentric, returning {latitude, longitude, h}. Longitude comes
    ''' straight from Atan2 and lies in (−π, π]. Latitude starts from a closed-form guess using
    ''' e2nd, then takes exactly three fixed-point passes with no convergence test. h is then read
    ''' off the Z equation using N from the last pass.
    ''' </summary>
    Public Shared Function GeocentricToGeodetic(X As Double, Y As Double, Z As Double, ellipsoid As Ellipsoid) As Double()
        'rad(latlongh)
        Dim e1st As Double = ellipsoid.e1st
        Dim e2nd As Double = ellipsoid.e2nd
        Dim a As Double = ellipsoid.a

        Dim r As Double = Math.Sqrt(Math.Pow(X, 2) + Math.Pow(Y, 2))
        Dim longitude As Double = Math.Atan2(Y, X)
        Dim latitude As Double = Math.Atan((Z * (1 + e2nd)) / r)
        Dim N As Double
        Dim h As Double
        For i = 0 To 2
            N = a / Math.Sqrt(1 - e1st * Math.Pow(Math.Sin(latitude), 2))
            latitude = Math.Atan((Z + e1st * N * Math.Sin(latitude)) / r)
        Next
        h = (Z / Math.Sin(latitude)) - ((1 - e1st) * N)

        Return {latitude, longitude, h}
    End Function

    ''' <summary>
    ''' Jacobian of X, Y, Z (rows) with respect to f, l, h (columns). The latitude column uses M + h
    ''' and the longitude column uses N + h. Entry (2,1) is not assigned because Z has no longitude
    ''' term.
    ''' </summary>
    Public Shared Function DifferentialMatrixGeodetic2Cartesian(f As Double, l As Double, h As Double, ellipsoid As Ellipsoid) As Matrix
        Dim diffMatrix As New Matrix(2, 2)
        Dim N = ellipsoid.getN(f)
        Dim M = ellipsoid.getM(f)
        diffMatrix(0, 0) = -(M + h) * Math.Sin(f) * Math.Cos(l)
        diffMatrix(0, 1) = -(N + h) * Math.Cos(f) * Math.Sin(l)
        diffMatrix(0, 2) = Math.Cos(f) * Math.Cos(l)

        diffMatrix(1, 0) = -(M + h) * Math.Sin(f) * Math.Sin(l)
        diffMatrix(1, 1) = (N + h) * Math.Cos(f) * Math.Cos(l)
        diffMatrix(1, 2) = Math.Cos(f) * Math.Sin(l)

        diffMatrix(2, 0) = (M + h) * Math.Cos(f)
        diffMatrix(2, 2) = Math.Sin(f)
        Return diffMatrix
    End Function

    ''' <summary>
    ''' Turns north, east and up offsets in metres into changes of latitude and longitude (radians)
    ''' and of height. DifferentialMatrixGeodetic2Local holds the reciprocal diagonal.
    ''' </summary>
    Public Shared Function DifferentialMatrixLocal2Geodetic(f As Double, h As Double, ellipsoid As Ellipsoid) As Matrix
        Dim diffMatrix As New Matrix(2, 2)
        Dim N = ellipsoid.getN(f)
        Dim M = ellipsoid.getM(f)
        diffMatrix(0, 0) = 1 / (M + h)

        diffMatrix(1, 1) = 1 / ((N + h) * Math.Cos(f))

        diffMatrix(2, 2) = 1

        Return diffMatrix
    End Function

    Public Shared Function DifferentialMatrixGeodetic2Local(f As Double, h As Double, ellipsoid As Ellipsoid) As Matrix
        Dim diffMatrix As New Matrix(2, 2)
        Dim N = ellipsoid.getN(f)
        Dim M = ellipsoid.getM(f)
        diffMatrix(0, 0) = M + h

        diffMatrix(1, 1) = (N + h) * Math.Cos(f)

        diffMatrix(2, 2) = 1

        Return diffMatrix
    End Function

    ''' <summary>
    ''' Rotates a geocentric difference into local north, east and up at (f, l), with the same rows
    ''' used inline by the azimuth and vertical-angle equations. DifferentialMatrixLocal2Cartesian
    ''' is its transpose.
    ''' </summary>
    Public Shared Function DifferentialMatrixCartesian2Local(f As Double, l As Double, ellipsoid As Ellipsoid) As Matrix
        Dim diffMatrix As New Matrix(2, 2)

        diffMatrix(0, 0) = -Math.Sin(f) * Math.Cos(l)
        diffMatrix(0, 1) = -Math.Sin(f) * Math.Sin(l)
        diffMatrix(0, 2) = Math.Cos(f)

        diffMatrix(1, 0) = -Math.Sin(l)
        diffMatrix(1, 1) = Math.Cos(l)

        diffMatrix(2, 0) = Math.Cos(f) * Math.Cos(l)
        diffMatrix(2, 1) = Math.Cos(f) * Math.Sin(l)
        diffMatrix(2, 2) = Math.Sin(f)


        Return diffMatrix
    End Function

    Public Shared Function DifferentialMatrixLocal2Cartesian(f As Double, l As Double, ellipsoid As Ellipsoid) As Matrix
        Dim diffMatrix As New Matrix(2, 2)

        diffMatrix(0, 0) = -Math.Sin(f) * Math.Cos(l)
        diffMatrix(0, 1) = -Math.Sin(l)
        diffMatrix(0, 2) = Math.Cos(f) * Math.Cos(l)

        diffMatrix(1, 0) = -Math.Sin(f) * Math.Sin(l)
        diffMatrix(1, 1) = Math.Cos(l)
        diffMatrix(1, 2) = Math.Cos(f) * Math.Sin(l)

        diffMatrix(2, 0) = Math.Cos(f)
        diffMatrix(2, 2) = Math.Sin(f)


        Return diffMatrix
    End Function

    ''' <summary>
    ''' Straight chord length in metres through geocentric space, not the distance along the
    ''' surface.
    ''' </summary>
    Public Shared Function DistanceEquationInLocalGeodetic(ci As Double(), cj As Double(), ellipsoid As Ellipsoid) As Double
        'ci,cj in rad
        Dim rCi = GeodeticToGeocentric(ci(0), ci(1), ci(2), ellipsoid)
        Dim rCj = GeodeticToGeocentric(cj(0), cj(1), cj(2), ellipsoid)

        Dim a = Math.Pow(rCj(0) - rCi(0), 2)
        Dim b = Math.Pow(rCj(1) - rCi(1), 2)
        Dim c = Math.Pow(rCj(2) - rCi(2), 2)
        Return Math.Sqrt(a + b + c)
    End Function

    Public Shared Function AzimuthEquationInLocalGeodetic(ci As Double(), cj As Double(), ellipsoid As Ellipsoid) As Double
        'ci,cj in rad
        Dim teta As Double = Nothing
        Dim rCi = GeodeticToGeocentric(ci(0), ci(1), ci(2), ellipsoid)

        Dim rCj = GeodeticToGeocentric(cj(0), cj(1), cj(2), ellipsoid)

        Dim f = ci(0)
        Dim l = ci(1)

        Dim dx = rCj(0) - rCi(0)
        Dim dy = rCj(1) - rCi(1)
        Dim dz = rCj(2) - rCi(2)

        ' Gives the east and north components at ci, so Atan2(e, n) runs clockwise from north. For
        ' example, e = −1 and n = 0 gives −π/2, which is returned as 3π/2.
        Dim e = -dx * Math.Sin(l) + dy * Math.Cos(l)
        Dim n = -dx * Math.Sin(f) * Math.Cos(l) - dy * Math.Sin(f) * Math.Sin(l) + dz * Math.Cos(f)
        teta = Math.Atan2(e, n)
        If teta < 0 Then teta = (2 * Math.PI + teta)
        Return teta

    End Function

    Public Shared Function VerticalAngleEquationInLocalGeodetic(ci As Double(), cj As Double(), ellipsoid As Ellipsoid) As Double
        'ci,cj in rad
        Dim alfa As Double = Nothing
        Dim rCi = GeodeticToGeocentric(ci(0), ci(1), ci(2), ellipsoid)
        Dim rCj = GeodeticToGeocentric(cj(0), cj(1), cj(2), ellipsoid)

        Dim f = ci(0)
        Dim l = ci(1)

        Dim dx = rCj(0) - rCi(0)
        Dim dy = rCj(1) - rCi(1)
        Dim dz = rCj(2) - rCi(2)

        ' u is the up component at ci, so asin(u / d) is the elevation of cj above ci's horizon.
        Dim u = dx * Math.Cos(f) * Math.Cos(l) + dy * Math.Cos(f) * Math.Sin(l) + dz * Math.Sin(f)
        Dim d = Math.Sqrt(Math.Pow(dx, 2) + Math.Pow(dy, 2) + Math.Pow(dz, 2))
        alfa = Math.Asin(u / d)
        If alfa < 0 Then alfa = (2 * Math.PI + alfa)
        Return alfa
    End Function
    ''' <summary>
    ''' Grid azimuth measured from the first coordinate axis toward the second, assembled by
    ''' quadrant. Example: dx = −1, dy = 1 gives atan(1) = π/4, then π − π/4 = 3π/4. Coincident
    ''' points return 0.
    ''' </summary>
    Public Shared Function AzimuthEquationPlanar(ci As Double(), cj As Double()) As Double
        'ci,cj sa w metrach
        Dim teta As Double = 0
        Dim _dy = cj(1) - ci(1)
        Dim _dx = cj(0) - ci(0)
        If _dx = 0 Then
            If _dy > 0 Then
                teta = Math.PI / 2
            ElseIf _dy < 0 Then
                teta = Math.PI * 1.5
            End If
        Else
            teta = Math.Atan(Math.Abs(_dy / _dx))
            If (_dx > 0 And _dy > 0) Then
                teta *= 1
            ElseIf (_dx < 0 And _dy >= 0) Then
                teta = Math.PI - teta
            ElseIf (_dx < 0 And _dy < 0) Then
                teta += Math.PI
            ElseIf (_dx > 0 And _dy < 0) Then
                teta = 2 * Math.PI - teta
            End If
        End If
        If teta < 0 Then teta = 2 * Math.PI + teta
        Return teta
    End Function
    Public Shared Function DistanceEquationPlanar(ci As Double(), cj As Double()) As Double
        'ci,cj sa w metrach
        Dim _dy = cj(1) - ci(1)
        Dim _dx = cj(0) - ci(0)
        Return Math.Sqrt(Math.Pow(_dy, 2) + Math.Pow(_dx, 2))
    End Function
End Class
