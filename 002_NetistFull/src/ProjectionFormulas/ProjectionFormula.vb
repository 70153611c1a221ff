' Abstract base that stores the origin (converted to radians), the scale factor, the false
' northing and easting, and the ellipsoid. It declares the two conversions each projection must
' supply, plus batch helpers that call them point by point.
Namespace ProjectionFormulas
Public MustInherit Class ProjectionFormula
    'Stopnie to Radiany 2 stopnie N 1 stopien E
    Protected gridOrigin As Double() = New Double(1) {}
    Protected scaleFactor As Double
    Protected falseOrigin As Integer() = New Integer(1) {}
    Protected ellipsoid As Ellipsoid
    Sub New(lat0 As Double, long0 As Double, k0 As Double, FN As Integer, FE As Integer, ellipsoid As Ellipsoid)
        gridOrigin(0) = lat0 * Math.PI / 180
        gridOrigin(1) = long0 * Math.PI / 180
        scaleFactor = k0
        falseOrigin(0) = FN
        falseOrigin(1) = FE
        Me.ellipsoid = ellipsoid
    End Sub

    Public MustOverride Function DirectFunction(f As Double, l As Double) As Double()
    Public MustOverride Function ReverseFunction(Northing As Double, Easting As Double) As Double()

    ''' <summary>
    ''' Replaces each point with DirectFunction's {northing, easting}. geodeticUnit 1 means degrees,
    ''' which are scaled to radians inside the caller's inner array first; any other value means
    ''' radians. Elements beyond the first two are dropped.
    ''' </summary>
    Public Sub DirectConvertArray(points As Double()(), geodeticUnit As Byte)
        For i As Integer = 0 To points.Length - 1
            Dim point As Double() = points(i)
            'unit conversion
            If geodeticUnit = 1 Then
                point(0) *= Math.PI / 180
                point(1) *= Math.PI / 180
            End If
            'conversion
            point = DirectFunction(point(0), point(1))
            points(i) = point
        Next
    End Sub
    ''' <summary>
    ''' Mirrors DirectConvertArray: each {northing, easting} becomes {latitude, longitude},
    ''' converted to degrees afterwards when geodeticUnit is 1.
    ''' </summary>
    Public Sub ReverseConvertArray(points As Double()(), geodeticUnit As Byte)
        For i As Integer = 0 To points.Length - 1
            Dim point As Double() = points(i)
            'conversion
            point = ReverseFunction(point(0), point(1))
            'unit conversion
            If geodeticUnit = 1 Then
                point(0) /= Math.PI / 180
                point(1) /= Math.PI / 180
            End If
            points(i) = point
        Next

    End Sub
End Class
End Namespace
