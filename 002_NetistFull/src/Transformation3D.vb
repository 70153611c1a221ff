''' <summary>
''' Applies a seven-parameter similarity transformation with small-angle rotations to geocentric
''' points. The constructor takes three translations, three rotations in arc seconds and a scale in
''' parts per million, and stores rotations in radians and scale as a plain factor. TransformPoint
''' does the linear transform, TransformGeodeticPoint wraps it with geodetic-geocentric conversions
''' on one ellipsoid, and TransformGeoidHeight adjusts a geoid height.
''' </summary>
Public Class Transformation3D
    Private tx, ty, tz, ex, ey, ez, ds As Double
    Public Sub New(ByVal tx As Double, ByVal ty As Double, ByVal tz As Double, _
                   ByVal ex As Double, ByVal ey As Double, ByVal ez As Double, ByVal ds As Double)
        Me.tx = tx
        Me.ty = ty
        Me.tz = tz
        ' 648000 arc seconds span π radians, so 1" becomes about 4.848e-6 rad; a scale of 2 ppm
        ' becomes 2e-6.
        Dim sToRad As Double = Math.PI / 648000 '"->rad
        Me.ex = ex * sToRad
        Me.ey = ey * sToRad
        Me.ez = ez * sToRad
        Me.ds = ds * 0.000001
    End Sub
    Public Function Invert() As Transformation3D
        Dim sToRad As Double = Math.PI / 648000 '"->rad
        ' Negated values are turned back into arc seconds and ppm because the constructor rescales
        ' its inputs again.
        Return New Transformation3D(-tx, -ty, -tz, -ex / sToRad, -ey / sToRad, -ez / sToRad, -ds * 1000000)
    End Function

    Public Function TransformGeoidHeight(ByVal lat As Double, ByVal lon As Double, ByVal N As Double, ByVal ellipsoid As Ellipsoid) As Double
        Dim dtx As Double = tx * Math.Cos(lat) * Math.Cos(lon)
        Dim dty As Double = ty * Math.Cos(lat) * Math.Sin(lon)
        Dim dtz As Double = tz * Math.Sin(lat)

        Dim n3 As Double = ellipsoid.getN(lat)
        Dim dr1 As Double = -ex * n3 * ellipsoid.e1st * Math.Sin(lat) * Math.Cos(lat) * Math.Sin(lon)
        Dim dr2 As Double = ey * n3 * ellipsoid.e1st * Math.Sin(lat) * Math.Cos(lat) * Math.Cos(lon)
        Dim dr3 As Double = ((ellipsoid.a ^ 2 / n3) + N) * ds

        Return dtx + dty + dtz + dr1 + dr2 + dr3 + N
    End Function

    Public Function TransformGeodeticPoint(ByVal lat As Double, ByVal lon As Double, ByVal h As Double, ByVal ellipsoid As Ellipsoid) As Double()
        Dim geoc As Double() = GeodeticFunctions.GeodeticToGeocentric(lat, lon, h, ellipsoid)
        Dim trGeoc As Double() = TransformPoint(geoc(0), geoc(1), geoc(2))
        Return GeodeticFunctions.GeocentricToGeodetic(trGeoc(0), trGeoc(1), trGeoc(2), ellipsoid)
    End Function

    Public Function TransformPoint(ByVal X As Double, ByVal Y As Double, ByVal Z As Double) As Double()

        ' Rotations enter as small-angle products: with ds = 1e-6 and X = 4,000,000, the scale
        ' term alone adds 4 to X.
        Dim trX As Double = X + tx + (ds * X) + (ez * Y) - (ey * Z)
        Dim [trY] As Double = Y + ty - (ez * X) + (ds * Y) + (ex * Z)
        Dim trZ As Double = Z + tz + (ey * X) - (ex * Y) + (ds * Z)

        Return New Double() {trX, [trY], trZ}
    End Function
End Class
