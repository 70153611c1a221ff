' Oblique azimuthal equidistant projection about an origin point, with the scale factor fixed at
' 1. PrepareConstants stores v0, the radius term at the origin latitude, which both directions use
' as the length scale. DirectFunction finds a point's azimuth Teta1 and angular distance Teta from
' the origin, then turns them into a distance by a power series. ReverseFunction runs a matching
' series backward. Angles are in radians and grid results are {northing, easting}.
Namespace ProjectionFormulas
Public Class ObliqueAzimuthalEquidistantProjectionFormula
    Inherits ProjectionFormula
    Dim v0 As Double
    Public Sub New(lat0 As Double, long0 As Double, FN As Integer, FE As Integer, ellipsoid As Ellipsoid)
        MyBase.New(lat0, long0, 1, FN, FE, ellipsoid)
        PrepareConstants()
    End Sub

    Private Sub PrepareConstants()
        v0 = ellipsoid.a / Math.Sqrt(1 - ellipsoid.e1st * Math.Pow(Math.Sin(gridOrigin(0)), 2))
    End Sub

    Public Overrides Function DirectFunction(f As Double, l As Double) As Double()
        Dim e_2 = ellipsoid.e1st
        Dim lat0 = gridOrigin(0)
        Dim long0 = gridOrigin(1)

        'Beta
        Dim N = ellipsoid.a / Math.Sqrt(1 - e_2 * Math.Pow(Math.Sin(f), 2))
        ' X is an auxiliary latitude for the point. It folds in the eccentricity offset between
        ' the point's normal and the origin's normal, using v0.
        Dim X = Math.Atan((1 - e_2) * Math.Tan(f) + (e_2 * v0 * Math.Sin(lat0)) / (N * Math.Cos(f)))
        Dim dashL = l - long0
        'Tettas
        Dim Teta1 = Math.Atan2(Math.Sin(dashL), Math.Cos(lat0) * Math.Tan(X) - Math.Sin(lat0) * Math.Cos(dashL))
        Dim m = Math.Sqrt(e_2) / Math.Sqrt(1 - e_2)
        Dim Nn = Math.Sin(lat0) * m
        Dim T = Math.Cos(lat0) * Math.Cos(Teta1) * m
        Dim Teta As Double
        ' A zero sine means the point is on the origin meridian, where the general formula would
        ' divide by zero. Teta is then taken from the meridian form, signed by cos(Teta1).
        If Math.Sin(Teta1) = 0 Then
            Teta = Math.Asin(Math.Cos(lat0) * Math.Sin(X) - Math.Sin(lat0) * Math.Cos(X)) * Math.Sign(Math.Cos(Teta1))
        Else
            Teta = Math.Asin((Math.Sin(dashL) * Math.Cos(X)) / Math.Sin(Teta1))
        End If

        ' m is reused here. It first held the eccentricity ratio behind Nn and T, and now becomes
        ' the series in Teta. Multiplying by v0 * Teta turns it into metres.
        m = 1 - ((Math.Pow(Teta, 2) * Math.Pow(T, 2)) * (1 - Math.Pow(T, 2))) / 6
        m += (Math.Pow(Teta, 3) / 8) * (Nn * T * (1 - 2 * Math.Pow(T, 2)))
        m += (Math.Pow(Teta, 4) / 120) * (Math.Pow(T, 2) * (4 - 7 * Math.Pow(T, 2)) - 3 * Math.Pow(Nn, 2) * (1 - 7 * Math.Pow(T, 2)))
        m -= (Math.Pow(Teta, 5) / 48) * (Nn * T)
        m *= v0 * Teta

        'N and E
        Dim a = m * Math.Cos(Teta1)
        Dim b = m * Math.Sin(Teta1)

        ' Distance and azimuth from the origin are split into northing and easting offsets before
        ' the false origin is added.
        Dim N1 = falseOrigin(0) + a
        Dim E = falseOrigin(1) + b
        Return {N1, E}
    End Function

    Public Overrides Function ReverseFunction(Northing As Double, Easting As Double) As Double()
        'reduce false origin
        Northing -= falseOrigin(0)
        Easting -= falseOrigin(1)
        Dim e_2 = ellipsoid.e1st
        Dim lat0 = gridOrigin(0)
        Dim long0 = gridOrigin(1)
        Dim pb = Math.Sqrt(Math.Pow(Easting, 2) + Math.Pow(Northing, 2))
        Dim teta1 = Math.Atan2(Easting, Northing)
        Dim a = -e_2 * Math.Pow(Math.Cos(lat0), 2) * Math.Pow(Math.Cos(teta1), 2) / (1 - e_2)
        Dim b = 3 * e_2 * (1 - a) * Math.Sin(lat0) * Math.Cos(lat0) * Math.Cos(teta1) / (1 - e_2)
        Dim j1 = pb / v0
        Dim j0 = j1 - a * (1 + a) * Math.Pow(j1, 3) / 6 - b * (1 + 3 * a) * Math.Pow(j1, 4) / 24
        Dim T = 1 - a * Math.Pow(j0, 2) / 2 - b * Math.Pow(j0, 3) / 6

        Dim f = Math.Asin(Math.Sin(lat0) * Math.Cos(j0) + Math.Cos(lat0) * Math.Sin(j0) * Math.Cos(teta1))
        Dim latitude As Double
        ' The correction divides by sin(f), so at f = 0 latitude is set to 0 directly.
        If f = 0 Then
            latitude = 0
        Else
            latitude = Math.Atan((1 - ((e_2 * T * Math.Sin(lat0)) / Math.Sin(f))) * Math.Tan(f) / (1 - e_2))
        End If
        Dim dashl = Math.Asin((Math.Sin(teta1) * Math.Sin(j0)) / Math.Cos(f))
        Dim longitude = long0 + dashl
        Return {latitude, longitude}
    End Function
End Class
End Namespace
