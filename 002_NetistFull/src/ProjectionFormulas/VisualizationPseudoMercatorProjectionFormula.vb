' Spherical Mercator for display, using ellipsoid.a as the sphere radius, with origin latitude 0
' and scale 1. DirectFunction takes radians and returns {northing, easting}, and ReverseFunction
' inverts it in closed form.
Namespace ProjectionFormulas
Public Class VisualizationPseudoMercatorProjectionFormula
    Inherits ProjectionFormula

    Public Sub New(long0 As Double, FN As Integer, FE As Integer, ellipsoid As Ellipsoid)
        MyBase.New(0, long0, 1, FN, FE, ellipsoid)
    End Sub

    Public Overrides Function DirectFunction(latitude As Double, longitude As Double) As Double()
        Dim R As Double = ellipsoid.a
        Dim Northing = falseOrigin(0) + R * Math.Log(Math.Tan(Math.PI / 4 + latitude / 2))
        Dim Easting = falseOrigin(1) + R * (longitude - gridOrigin(1))
        Return {Northing, Easting}
    End Function

    Public Overrides Function ReverseFunction(Northing As Double, Easting As Double) As Double()
        Dim R As Double = ellipsoid.a
        ' X is minus the isometric latitude, so π/2 − 2·atan(e^X) recovers latitude. For example,
        ' Northing = FN gives X = 0 and latitude 0.
        Dim X = (falseOrigin(0) - Northing) / R
        Dim latitude As Double = Math.PI / 2 - 2 * Math.Atan(Math.Pow(Math.E, X))
        Dim longitude = (Easting - falseOrigin(1)) / R + +gridOrigin(1)
        Return {latitude, longitude}
    End Function
End Class
End Namespace
