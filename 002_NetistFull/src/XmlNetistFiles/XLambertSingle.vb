' Defines the Lambert conic projection with one standard parallel. It tags itself LSP, inherits
' the SF scale factor, and builds the conic formula from the central parallel, meridian, scale and
' false offsets, with northing before easting.
Namespace XmlNetistFiles
Public Class XLambertSingle
    Inherits XProjectionWithScale

    Public Sub New()
        MyBase.prType = [Type].LSP
    End Sub

    Public Sub New(x As XElement)
        MyBase.New(x)
        MyBase.prType = [Type].LSP
    End Sub


    Public Overrides Function GetProjectionFormula(ellipsoid As Ellipsoid) As ProjectionFormulas.ProjectionFormula
        Return New ProjectionFormulas.LambertConformalConicProjectionFormula( _
                           cp, cm, k0, FN, FE, ellipsoid)
    End Function

    Public Overrides ReadOnly Property ProjectionTypeString As String
        Get
            Return "Lambert Single Parallel"
        End Get
    End Property
End Class
End Namespace
