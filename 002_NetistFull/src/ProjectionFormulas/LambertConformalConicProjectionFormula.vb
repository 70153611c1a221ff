' Lambert conformal conic projection on the ellipsoid, built either from one standard parallel at
' the origin latitude with a scale factor, or from two standard parallels. The constructor fixes
' the variant, and PrepareConstants derives n, coneFactor and the origin radius po once.
' DirectFunction and ReverseFunction reuse those values. Angles are in radians and grid values are
' {northing, easting}.
Namespace ProjectionFormulas
Public Class LambertConformalConicProjectionFormula
    Inherits ProjectionFormula
    Dim type As StandardParallels
    Dim sp() As Double
    Dim n, coneFactor, po As Double
    ''' <summary>
    ''' Two-parallel form: sp1 and sp2 arrive in degrees and are stored in radians. The base scale
    ''' factor is 0 and is never applied in this variant.
    ''' </summary>
    Sub New(sp1 As Double, sp2 As Double, lat0 As Double, long0 As Double, FN As Integer, FE As Integer, ellipsoid As Ellipsoid)
        MyBase.New(lat0, long0, 0, FN, FE, ellipsoid)
        sp = New Double(1) {}
        sp(0) = sp1 * Math.PI / 180
        sp(1) = sp2 * Math.PI / 180
        type = StandardParallels.SP2
        PrepareConstants()
    End Sub

    Sub New(lat0 As Double, long0 As Double, k0 As Double, FN As Integer, FE As Integer, ellipsoid As Ellipsoid)
        MyBase.New(lat0, long0, k0, FN, FE, ellipsoid)
        type = StandardParallels.SP1
        PrepareConstants()
    End Sub

    ''' <summary>
    ''' With one parallel, n is the sine of the origin latitude. With two, n is the ratio of log
    ''' differences of m and t, which keeps scale equal on both parallels. po is the radius at the
    ''' origin latitude, multiplied by k0 only in the one-parallel case.
    ''' </summary>
    Private Sub PrepareConstants()
        Dim t0 = t(gridOrigin(0))
        If type = StandardParallels.SP1 Then
            Dim m0 = m(gridOrigin(0))
            n = Math.Sin(gridOrigin(0))
            coneFactor = m0 / (n * Math.Pow(t0, n))
        Else
            Dim m1 = m(sp(0))
            Dim m2 = m(sp(1))
            Dim t1 = t(sp(0))
            Dim t2 = t(sp(1))
            n = (Math.Log(m1) - Math.Log(m2)) / (Math.Log(t1) - Math.Log(t2))
            coneFactor = m1 / (n * Math.Pow(t1, n))
        End If
        po = ellipsoid.a * coneFactor * Math.Pow(t0, n)
        If type = StandardParallels.SP1 Then
            po *= scaleFactor
        End If
    End Sub

    Public Overrides Function DirectFunction(f As Double, l As Double) As Double()
        Dim r As Double = ellipsoid.a * coneFactor * Math.Pow(t(f), n)
        If type = StandardParallels.SP1 Then
            r *= scaleFactor
        End If
        Dim d As Double = n * (l - gridOrigin(1))
        Dim E As Double = falseOrigin(1) + r * Math.Sin(d)
        Dim northingValue As Double = falseOrigin(0) + po - r * Math.Cos(d)
        ' NaN results are reported as 0 instead of being passed on.
        If Double.IsNaN(northingValue) Then northingValue = 0
        If Double.IsNaN(E) Then E = 0
        Return {northingValue, E}
    End Function

    Public Overrides Function ReverseFunction(Northing As Double, Easting As Double) As Double()
        'reduce false origin
        Northing -= falseOrigin(0)
        Easting -= falseOrigin(1)

        Dim r As Double = Math.Sqrt(Math.Pow(Easting, 2) + Math.Pow(po - Northing, 2))
        If n < 0 Then r *= -1
        Dim d As Double = Math.Atan(Easting / (po - Northing)) / n
        Dim longitude = d + gridOrigin(1)
        Dim tValue As Double
        If type = StandardParallels.SP1 Then
            tValue = Math.Pow(r / (ellipsoid.a * scaleFactor * coneFactor), 1 / n)
        Else
            tValue = Math.Pow(r / (ellipsoid.a * coneFactor), 1 / n)
        End If
        ' The first guess ignores eccentricity. The loop re-applies the eccentricity term until
        ' two successive latitudes differ by less than zakres radians, for at most 11 passes, and
        ' keeps the last value if it has not converged.
        Dim latitude As Double = Math.PI / 2 - 2 * Math.Atan(tValue)
        'Zakres Iteracji
        Dim zakres = 0.000000000242406840554768
        Dim e = Math.Sqrt(ellipsoid.e1st)

        Dim index As Integer = 0
        Dim dash As Double
        Do
            dash = latitude
            latitude = Math.PI / 2 - 2 * (Math.Atan(tValue * (Math.Pow(((1 - e * Math.Sin(latitude)) / (1 + e * Math.Sin(latitude))), (e / 2)))))
            If Math.Abs(latitude - dash) < zakres Then
                Exit Do
            End If
            index += 1
        Loop While (index <= 10)
        If Double.IsNaN(latitude) Then latitude = 0
        If Double.IsNaN(longitude) Then longitude = 0
        Return {latitude, longitude}
    End Function
    ''' <summary>
    ''' m and t are the Lambert helper terms of latitude. e1st enters as e², and its square root as
    ''' e.
    ''' </summary>
    Private Function m(f As Double) As Double
        Return Math.Cos(f) / Math.Sqrt(1 - ellipsoid.e1st * Math.Pow(Math.Sin(f), 2))
    End Function
    Private Function t(f As Double) As Double
        Dim e = Math.Sqrt(ellipsoid.e1st)
        Return Math.Tan(Math.PI / 4 - f / 2) / (Math.Pow(((1 - e * Math.Sin(f)) / (1 + e * Math.Sin(f))), (e / 2)))
    End Function
    Private Enum StandardParallels
        SP1
        SP2
    End Enum
End Class
End Namespace
