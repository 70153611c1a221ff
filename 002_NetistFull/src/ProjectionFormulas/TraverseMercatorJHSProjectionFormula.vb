' Transverse Mercator computed by series in n, which is derived from the ellipsoid. A latitude
' first becomes a conformal latitude, then spherical transverse coordinates, which four harmonic
' terms correct. PrepareConstants must run first, because DirectJH reads hf and both directions
' read n, B and Mo. DirectFunction scales DirectJH's dimensionless {zeta, etta} by B and the scale
' factor, then shifts by Mo and the false origin. ReverseFunction undoes the series with its own
' coefficients and iterates for latitude.
Namespace ProjectionFormulas
Public Class TraverseMercatorJHSProjectionFormula
    Inherits ProjectionFormula
    Dim n As Double
    Dim B As Double
    Dim hf As Double()
    Dim Mo As Double
    Public Sub New(lat0 As Double, long0 As Double, k0 As Double, FN As Integer, FE As Integer, ellipsoid As Ellipsoid)
        MyBase.New(lat0, long0, k0, FN, FE, ellipsoid)
        PrepareConstants()

    End Sub
    'Funkcje Oryginalne
    Private Sub PrepareConstants()
        n = ellipsoid.f / (2 - ellipsoid.f)
        ' B turns the dimensionless series into metres. hf holds the four forward coefficients in
        ' powers of n.
        B = (ellipsoid.a / (1 + n)) * (1 + Math.Pow(n, 2) / 4 + Math.Pow(n, 4) / 64)
        hf = New Double(3) {}
        hf(0) = (n / 2) - ((2 / 3) * Math.Pow(n, 2)) + ((5 / 16) * Math.Pow(n, 3)) + ((41 / 180) * Math.Pow(n, 4))
        hf(1) = ((13 / 48) * Math.Pow(n, 2)) - ((3 / 5) * Math.Pow(n, 3)) + ((557 / 1440) * Math.Pow(n, 4))
        hf(2) = ((61 / 240) * Math.Pow(n, 3)) - ((103 / 140) * Math.Pow(n, 4))
        hf(3) = (49561 / 161280) * Math.Pow(n, 4)
        Dim lat0 = gridOrigin(0)
        Dim piBy2 = (Math.PI / 2)
        Dim f As Double
        ' Mo is the unscaled northing of the origin latitude. The equator and poles are written
        ' directly. Other latitudes go through DirectJH at the central meridian, where delta is 0
        ' and only the meridian series remains.
        If lat0 = 0 Then
            f = 0
        ElseIf lat0 = piBy2 Then
            f = B * piBy2
        ElseIf lat0 = -piBy2 Then
            f = B * -piBy2
        Else
            Dim x = DirectJH(lat0, gridOrigin(1))
            f = B * x(0)
        End If
        Mo = f


    End Sub

    Public Overrides Function DirectFunction(f As Double, l As Double) As Double()
        Dim X = DirectJH(f, l)
        Dim E = falseOrigin(1) + scaleFactor * B * X(1)
        ' Subtracting Mo places the origin latitude at northing FN. Mo is scaled by k0 like the
        ' other terms.
        Dim northingValue = falseOrigin(0) + scaleFactor * (B * X(0) - Mo)
        Return {northingValue, E}
    End Function

    Public Overrides Function ReverseFunction(Northing As Double, Easting As Double) As Double()
        'reduce false origin
        Northing -= falseOrigin(0)
        Easting -= falseOrigin(1)
        'stage 1
        Dim h(3) As Double
        ' Inverse series coefficients, recomputed from n on every call.
        h(0) = (n / 2) - ((2 / 3) * Math.Pow(n, 2)) + ((37 / 96) * Math.Pow(n, 3)) - ((1 / 360) * Math.Pow(n, 4))
        h(1) = ((1 / 48) * Math.Pow(n, 2)) + ((1 / 15) * Math.Pow(n, 3)) - ((437 / 1440) * Math.Pow(n, 4))
        h(2) = ((17 / 480) * Math.Pow(n, 3)) - ((37 / 840) * Math.Pow(n, 4))
        h(3) = (4397 / 161280) * Math.Pow(n, 4)

        Dim etta = Easting / (B * scaleFactor)
        Dim zeta = (Northing + scaleFactor * Mo) / (B * scaleFactor)

        Dim dzeta = zeta - h(0) * Math.Sin(2 * zeta) * Math.Cosh(2 * etta) - h(1) * Math.Sin(4 * zeta) * Math.Cosh(4 * etta) - h(2) * Math.Sin(6 * zeta) * Math.Cosh(6 * etta) - h(3) * Math.Sin(8 * zeta) * Math.Cosh(8 * etta)
        Dim dnetta = etta - h(0) * Math.Cos(2 * zeta) * Math.Sinh(2 * etta)
        dnetta -= h(1) * Math.Cos(4 * zeta) * Math.Sinh(4 * etta)
        dnetta -= h(2) * Math.Cos(6 * zeta) * Math.Sinh(6 * etta)
        dnetta -= h(3) * Math.Cos(8 * zeta) * Math.Sinh(8 * etta)

        ' fi_ is the conformal latitude. The loop solves the isometric-latitude relation by
        ' fixed-point steps until successive values differ by less than 1e-10 or 11 passes are
        ' done.
        Dim fi_ = Math.Asin(Math.Sin(dzeta) / Math.Cosh(dnetta))
        Dim e As Double = Math.Sqrt(ellipsoid.e1st)
        Dim initialT = Asinh(Math.Tan(fi_))
        Dim deltaT = initialT + e * Atanh(e * Math.Tanh(initialT))
        Dim zakres = 0.0000000001
        Dim index As Integer = 0
        Dim tdash As Double
        Do
            tdash = deltaT
            deltaT = initialT + e * Atanh(e * Math.Tanh(tdash))
            If Math.Abs(deltaT - tdash) < zakres Then
                Exit Do
            End If
            index += 1
        Loop While (index <= 10)

        ' zeta and etta are reused to hold the final latitude and longitude.
        zeta = Math.Atan(Math.Sinh(deltaT))
        etta = gridOrigin(1) + Math.Asin(Math.Tanh(dnetta) / Math.Cos(fi_))
        Return {zeta, etta}

    End Function

    ''' <summary>
    ''' Returns dimensionless {zeta, etta} for a point relative to the central meridian. fi is the
    ''' conformal latitude and delta the eastward term, both taken before the hf corrections are
    ''' added.
    ''' </summary>
    Private Function DirectJH(f As Double, l As Double) As Double()
        'Serce algorytmu
        Dim e = Math.Sqrt(ellipsoid.e1st)
        Dim fi = Math.Atan(Math.Sinh(Asinh(Math.Tan(f)) - e * Atanh(e * Math.Sin(f))))
        Dim delta = Atanh(Math.Cos(fi) * Math.Sin(l - gridOrigin(1)))
        Dim dzeta = Math.Asin(Math.Sin(fi) * Math.Cosh(delta))
        Dim zeta = dzeta + hf(0) * Math.Sin(2 * dzeta) * Math.Cosh(2 * delta)
        zeta += hf(1) * Math.Sin(4 * dzeta) * Math.Cosh(4 * delta)
        zeta += hf(2) * Math.Sin(6 * dzeta) * Math.Cosh(6 * delta)
        zeta += hf(3) * Math.Sin(8 * dzeta) * Math.Cosh(8 * delta)

        Dim etta = delta + hf(0) * Math.Cos(2 * dzeta) * Math.Sinh(2 * delta)
        etta += hf(1) * Math.Cos(4 * dzeta) * Math.Sinh(4 * delta)
        etta += hf(2) * Math.Cos(6 * dzeta) * Math.Sinh(6 * delta)
        etta += hf(3) * Math.Cos(8 * dzeta) * Math.Sinh(8 * delta)

        Return {zeta, etta}
    End Function
    ''' <summary>
    ''' Log form of the inverse hyperbolic sine. Asinh(0) is 0.
    ''' </summary>
    Private Function Asinh(value As Double) As Double
        Return Math.Log(value + Math.Sqrt(Math.Pow(value, 2) + 1))
    End Function
    ''' <summary>
    ''' An input of 0 returns 0 directly, and inputs below 1 use the single-log form.
    ''' </summary>
    Private Function Atanh(value As Double) As Double
        Dim result As Double
        If value = 0 Then
            result = 0
        ElseIf value < 1 Then
            result = (1 / 2) * Math.Log((1 + value) / (1 - value))
        Else
            result = (1 / 2) * (Math.Log(1 + value) - Math.Log(1 - value))
        End If
        Return result
    End Function
End Class
End Namespace
