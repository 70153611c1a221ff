' Adds the scale factor k0 shared by the scaled projections. It defaults to 1.0 and is stored as
' an SF element appended after the base children.
Namespace XmlNetistFiles
Public MustInherit Class XProjectionWithScale
    Inherits XProjection

    Public Property Scale As Double
        Get
            Return Me.k0
        End Get
        Set(value As Double)
            Me.k0 = value
        End Set
    End Property

    Protected k0 As Double

    Public Sub New()
        k0 = 1.0
    End Sub

    Public Sub New(x As XElement)
        MyBase.New(x)
        ' XmlConvert reads the same invariant number format that CreateXml writes.
        k0 = System.Xml.XmlConvert.ToDouble(x.Element("SF").Value)
    End Sub

    Public Overrides Function CreateXml() As XElement
        Dim x = MyBase.CreateXml
        x.Add(New XElement("SF", k0))
        Return x
    End Function

End Class
End Namespace
