' Holds an ellipsoid as a name, a semi-major axis a and an inverse flattening invF, read from and
' written to an Ellipsoid element with a Name attribute and A and INVF children. The semi-minor
' axis and flattening are computed from a and invF, so setting either of them rewrites invF.
' CreateEllipsoidObject turns the pair into the Ellipsoid that projection formulas use.
Namespace XmlNetistFiles
Public Class XEllipsoid

    Public Sub New()
        ' Defaults are a = 6378388 and 1/f = 297; the name stays Nothing until it is set.
        a = 6378388.0
        invF = 297
    End Sub

    Public Sub New(e As XElement)
        name = e.Attribute("Name").Value
        a = Double.Parse(e.Element("A").Value, System.Globalization.CultureInfo.InvariantCulture)
        invF = Double.Parse(e.Element("INVF").Value, System.Globalization.CultureInfo.InvariantCulture)
    End Sub

    Public Function CreateXml() As XElement
        Dim x As New XElement("Ellipsoid")
        x.Add(New XAttribute("Name", name),
              New XElement("A", a),
              New XElement("INVF", invF))
        Return x
    End Function

    Private name As String
    Private a As Double
    Private invF As Double

    Public Function CreateEllipsoidObject() As Ellipsoid
        Return New Ellipsoid(a, SemiMinorAxis)
    End Function

    Public Property EllipsoidName As String
        Get
            Return Me.name
        End Get
        Set(value As String)
            Me.name = value
        End Set
    End Property

    Public Property SemiMajorAxis As Double
        Get
            Return Me.a
        End Get
        Set(value As Double)
            Me.a = value
        End Set
    End Property

    Public Property InverseFlattening As Double
        Get
            Return Me.invF
        End Get
        Set(value As Double)
            Me.invF = value
        End Set
    End Property

    Public Property SemiMinorAxis As Double
        Get
            ' b = a(1 − 1/invF); with the defaults, 6378388 × (1 − 1/297) ≈ 6356911.95.
            Return Me.a * (1 - 1 / Me.invF)
        End Get
        Set(value As Double)
            ' Solves the getter for invF, so a must already hold its final value before this is
            ' set.
            Me.invF = Me.a / (Me.a - value)
        End Set
    End Property

    Public Property Flattening As Double
        Get
            Return 1.0 / Me.invF
        End Get
        Set(value As Double)
            Me.invF = 1.0 / value
        End Set
    End Property


End Class
End Namespace
