' Defines the stereographic projection. It tags itself SG, inherits the SF scale factor, and
' builds the stereographic formula from the central parallel, meridian, scale, and false northing
' then easting.
Namespace XmlNetistFiles
Public Class XStereographic
    Inherits XProjectionWithScale

    Public Sub New()
        MyBase.prType = [Type].SG
    End Sub

    Public Sub New(x As XElement)
        MyBase.New(x)
        MyBase.prType = [Type].SG
    End Sub


    Public Overrides Function GetProjectionFormula(ellipsoid As Ellipsoid) As ProjectionFormulas.ProjectionFormula
        Return New ProjectionFormulas.StereographicProjectionFormula( _
                           cp, cm, k0, FN, FE, ellipsoid)
    End Function

    Public Overrides ReadOnly Property ProjectionTypeString As String
        Get
            Return "Stereographic"
        End Get
    End Property

End Class
End Namespace
