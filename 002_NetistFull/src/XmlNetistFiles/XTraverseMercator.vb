' Defines the projection tagged TM, displayed as Traverse Mercator. It inherits the SF scale
' factor and builds a TraverseMercatorJHSProjectionFormula from the central parallel, meridian,
' scale, and false northing then easting.
Namespace XmlNetistFiles
Public Class XTraverseMercator
    Inherits XProjectionWithScale

    Public Sub New()
        MyBase.prType = [Type].TM
    End Sub


    Public Sub New(x As XElement)
        MyBase.New(x)
        MyBase.prType = [Type].TM
    End Sub

    Public Overrides Function GetProjectionFormula(ellipsoid As Ellipsoid) As ProjectionFormulas.ProjectionFormula
        Return New ProjectionFormulas.TraverseMercatorJHSProjectionFormula( _
                           cp, cm, k0, FN, FE, ellipsoid)
    End Function

    Public Overrides ReadOnly Property ProjectionTypeString As String
        Get
            Return "Traverse Mercator"
        End Get
    End Property
End Class
End Namespace
