' Oblique stereographic projection through a conformal sphere. Latitude is first mapped to a
' conformal latitude on a sphere of radius r, then projected stereographically from the origin.
' PrepareComformalParameters sets r, n, c and the origin's conformal latitude x0 once.
' ReverseFunction inverts the sphere step in closed form and the ellipsoid step by iteration.
Namespace ProjectionFormulas
Public Class StereographicProjectionFormula
    Inherits ProjectionFormula
    'Parametry dla Poprzeniu Konformalnego
    Dim r, n, c, x0 As Double
    Public Sub New(lat0 As Double, long0 As Double, k0 As Double, FN As Integer, FE As Integer, ellipsoid As Ellipsoid)
        MyBase.New(lat0, long0, k0, FN, FE, ellipsoid)
        PrepareComformalParameters()
    End Sub

    Private Sub PrepareComformalParameters()
        Dim latgrid As Double = gridOrigin(0)
        ' r is the geometric mean of the two radii at the origin latitude. n must be assigned
        ' before wFunction runs, because wFunction raises its result to the power n. c makes the
        ' origin's w map to x0.
        r = Math.Sqrt(ellipsoid.getM(latgrid) * ellipsoid.getN(latgrid))
        Dim e1st As Double = ellipsoid.e1st
        n = Math.Sqrt(1 + (e1st * (Math.Pow(Math.Cos(latgrid), 4)) / (1 - e1st)))
        Dim w As Double = wFunction(latgrid)
        Dim wInBrackets As Double = (w - 1) / (w + 1)
        c = ((n + Math.Sin(latgrid)) * (1 - wInBrackets)) / ((n - Math.Sin(latgrid)) * (1 + wInBrackets))
        w *= c
        x0 = Math.Asin((w - 1) / (w + 1))
    End Sub
    ''' <summary>
    ''' Conformal transfer raised to the power n. Later, (W − 1)/(W + 1) gives the sine of the
    ''' conformal latitude.
    ''' </summary>
    Private Function wFunction(f As Double) As Double
        Dim e As Double = Math.Sqrt(ellipsoid.e1st)
        Dim elem1 As Double = (1 + Math.Sin(f)) / (1 - Math.Sin(f))
        Dim elem2 As Double = (1 - e * Math.Sin(f)) / (1 + e * Math.Sin(f))
        Return Math.Pow(elem1 * Math.Pow(elem2, e), n)
    End Function
    Public Overrides Function DirectFunction(f As Double, l As Double) As Double()
        Dim W As Double = c * wFunction(f)
        Dim x As Double = Math.Asin((W - 1) / (W + 1))
        Dim y As Double = n * (l - gridOrigin(1))
        ' B is the shared stereographic denominator. At the origin itself B is 2 and both offsets
        ' are 0.
        Dim B As Double = 1 + Math.Sin(x) * Math.Sin(x0) + Math.Cos(x) * Math.Cos(x0) * Math.Cos(y)
        Dim E As Double = falseOrigin(1) + ((2 * r * scaleFactor * Math.Cos(x) * Math.Sin(y)) / B)
        Dim northingValue As Double = falseOrigin(0) + ((2 * r * scaleFactor * (Math.Sin(x) * Math.Cos(x0) - Math.Cos(x) * Math.Sin(x0) * Math.Cos(y))) / B)

        Return {northingValue, E}
    End Function
    Public Overrides Function ReverseFunction(Northing As Double, Easting As Double) As Double()
        'reduce false origin
        Northing -= falseOrigin(0)
        Easting -= falseOrigin(1)
        'proste funkcje
        Dim val2 = 2 * r * scaleFactor
        Dim e = Math.Sqrt(ellipsoid.e1st)

        Dim val7 = val2 * Math.Tan(Math.PI / 4 - x0 / 2)
        Dim val8 = 2 * val2 * Math.Tan(x0) + val7
        Dim val9 = Math.Atan(Easting / (val8 + Northing))
        Dim val10 = Math.Atan(Easting / (val7 - Northing)) - val9
        ' Longitude is recovered in closed form from the two auxiliary angles and divided by n.
        Dim l = (val10 + 2 * val9) / n + gridOrigin(1)

        ' X is the conformal latitude and valTemp its isometric value. The loop refines f with
        ' Newton-style corrections until a correction falls below zakres radians or 11 passes are
        ' done.
        Dim X = x0 + 2 * Math.Atan((Northing - Easting * Math.Tan(val10 / 2)) / val2)
        Dim valTemp = (1 / 2) * Math.Log((1 + Math.Sin(X)) / (c - c * Math.Sin(X))) / n
        Dim f = 2 * Math.Atan(Math.Pow(Math.E, valTemp)) - Math.PI / 2
        'Zakres Iteracji
        Dim zakres = 0.000000000242406840554768
        Dim index As Integer = 0

        Do
            X = Math.Log(Math.Tan(f / 2 + Math.PI / 4) * Math.Pow((1 - e * Math.Sin(f)) / (1 + e * Math.Sin(f)), e / 2))
            val9 = (X - valTemp) * Math.Cos(f) * (1 - Math.Pow(e, 2) * Math.Pow(Math.Sin(f), 2)) / (1 - Math.Pow(e, 2))
            f -= val9
            If (Math.Abs(val9) < zakres) Then
                Exit Do
            End If
            index += 1
        Loop While (index <= 10)

        Return {f, l}
    End Function
End Class
End Namespace
