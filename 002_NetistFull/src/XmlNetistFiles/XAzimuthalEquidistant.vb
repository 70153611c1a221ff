' Defines the azimuthal equidistant projection. Both constructors tag it AE and it adds no XML
' fields of its own. GetProjectionFormula passes the central parallel, central meridian and false
' offsets to the oblique azimuthal equidistant formula.
Namespace XmlNetistFiles
Public Class XAzimuthalEquidistant
    Inherits XProjection

    Public Sub New()
        MyBase.prType = [Type].AE
    End Sub

    Public Sub New(x As XElement)
        MyBase.New(x)
        MyBase.prType = [Type].AE
    End Sub

    Public Overrides Function GetProjectionFormula(ellipsoid As Ellipsoid) As ProjectionFormulas.ProjectionFormula
        Return New ProjectionFormulas.ObliqueAzimuthalEquidistantProjectionFormula(
                           cp, cm, FN, FE, ellipsoid)
    End Function

    Public Overrides ReadOnly Property ProjectionTypeString As String
        Get
            Return "Azimuthal Equidistant"
        End Get
    End Property
End Class
End Namespace
